Imports System.Xml

Namespace SelraVex
    Partial Public Class Grid
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Reads a saved grid layout from an XML file path (isFile True) or from XML text (isFile
        ''' False) and applies it to this control. It returns False when the file is missing, the
        ''' root element is absent or unrecognized, sizing fails, or a section that needs sized
        ''' arrays comes too early. Sections are applied in document order as they are read. An
        ''' early False return does not undo sections that were already applied, so the grid can be
        ''' left partly loaded. Exceptions from Load or LoadXml are not caught here and reach the
        ''' caller.
        ''' </summary>
        Private Function ApplyXmlLayout(ByVal source As String, ByVal isFile As Boolean) As Boolean
            ' Set once the cells section has been processed, even if it had no items; the charts
            ' section refuses to run until this is True.
            Dim cellsLoaded As Boolean
            ' Records that the settings section supplied a row height factor, so the factor is
            ' rescaled by heightScale only when it came from the document and not when it kept its
            ' earlier value.
            Dim rowHeightFactorRead As Boolean
            ' Becomes True only after the settings section has sized the cell, row and column
            ' arrays. The columns, rows, cells, charts, images, combo, merge and page-break
            ' sections return False if they appear before that section.
            Dim sizeInitialized As Boolean
            ' A running count of processed nodes, shared by every section. Divided by totalNodes,
            ' it drives each RaisePercentComplete call.
            Dim progressCount As Integer
            ' Ratios of the current screen density to the density the layout was saved at. They
            ' scale stored widths and heights, and stay 0 until the settings section computes
            ' them.
            Dim widthScale, heightScale As Single
            Dim mergeRange As CellRange
            Dim pageSetupMode As Integer
            Dim pageSetupValue2, pageSetupValue1 As Single
            Dim isPackage As Boolean
            Dim mergeRowIndex As Integer
            Dim editor As Controls.ComboEditor
            Dim index As Integer
            Dim colIndex As Integer
            ' Horizontal density of the source layout. It starts at the current screen value, so
            ' the scale is 1 unless the settings section supplies a positive override.
            Dim sourceTwipsX As Integer
            ' Vertical counterpart of sourceTwipsX, with the same default and the same override
            ' rules.
            Dim sourceTwipsY As Integer
            Dim totalNodes As Integer
            Dim rowIndex As Integer
            Dim mergeColIndex As Integer
            Dim cell As CellInfo
            Dim chartRange As CellRange
            Dim root As XmlElement
            Dim doc As New XmlDocument
            Dim headerText, footerText, headerPosition, footerPosition As String
            Dim headerFont, footerFont As Font
            Dim title As ReportTitle
            Dim buffer() As Byte
            Dim isBinary As Boolean
            Dim byteCount As Integer
            Dim fileNumber As Integer
            Dim tempFile, key As String

            ' With no resolver set, DTDs and external entities that the input refers to are not
            ' fetched while Load or LoadXml runs.
            doc.XmlResolver = Nothing
            isPackage = False
            ' Dir returns an empty string when nothing matches the path, so a missing file gives
            ' False before any parsing. Text input (isFile False) skips this check.
            If isFile AndAlso Len(Dir(source)) = 0 Then
                Return False
            End If
            ' Defaults both source densities to the current screen densities. With no override in
            ' the document, widthScale and heightScale come out as exactly 1.
            sourceTwipsX = Rendering.GridHelpers.PixelsPerInchX
            sourceTwipsY = Rendering.GridHelpers.PixelsPerInchY
            ' Load reads from a path and LoadXml parses a string. Malformed XML makes either call
            ' throw, and that exception leaves this method unhandled.
            If isFile Then
                doc.Load(source)
            Else
                doc.LoadXml(source)
            End If
            root = doc.DocumentElement
            ' A document without a root element cannot be interpreted, so the method gives up
            ' before touching any grid state.
            If root Is Nothing Then
                doc = Nothing
                Return False
            End If
            ' The lowercased root name picks between two accepted formats. isPackage records which
            ' one it was, and later sections read several values differently depending on it. Any
            ' other root name is rejected.
            Select Case LCase$(root.Name)
                Case StringTable.GetString(39544)
                    isPackage = True
                    ' The package format starts from border mode 1. This is set before the
                    ' sections are read, so a border-mode entry in the settings section can still
                    ' replace it.
                    _layout.BorderMode = 1
                Case StringTable.GetString(39564)
                    isPackage = False
                Case Else
                    doc = Nothing
                    root = Nothing
                    Return False
            End Select
            ' Reports 0 percent before any section is read. totalNodes from CountNodes is the
            ' denominator for every later progress report.
            RaisePercentComplete(StringTable.GetString(39592), 0)
            totalNodes = CountNodes(root)
            ' Top-level sections are matched by lowercased name and handled in the order they
            ' appear. Unrecognized sections are skipped but still counted for progress, so the
            ' order of sections in the document decides which size-dependent sections succeed.
            For Each section As XmlNode In root.ChildNodes
                Select Case LCase$(section.Name)
                    ' Settings section. Each child sets one appearance colour, behaviour flag,
                    ' mode code or size limit. After the loop it allocates the cell, row and
                    ' column arrays and computes the density scales, so most other sections depend
                    ' on it coming first.
                    Case StringTable.GetString(39618)
                        For Each item As XmlNode In section.ChildNodes
                            Select Case LCase$(item.Name)
                                Case StringTable.GetString(39650)
                                    ' Every colour entry goes through ReadColorFromXml on the
                                    ' element itself, so the colour's encoding is decided there
                                    ' and not by this loop.
                                    _appearance.BackColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39674)
                                    _appearance.BackColorAlternate = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39698)
                                    _appearance.EditorBackColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39746)
                                    _appearance.BackColorBkg = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39774)
                                    _appearance.CommentColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39810)
                                    _appearance.FixedBackColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39842)
                                    _appearance.ScrollBarColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39880)
                                    _appearance.SelectionBorderColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39908)
                                    _appearance.ForeColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39934)
                                    _appearance.FixedForeColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(39968)
                                    _appearance.GridColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(40012)
                                    _appearance.CommentIndicatorColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(40058)
                                    _appearance.BorderColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(40094)
                                    _appearance.CellBorderColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(40116)
                                    _appearance.EditorForeColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(40160)
                                    _appearance.DisabledForeColor = ReadColorFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(40200)
                                    ' Boolean settings in this loop are True only when the
                                    ' lowercased text equals one specific table string. Empty
                                    ' text, or any other spelling, gives False rather than leaving
                                    ' the old value in place.
                                    _boldFixedCell = (LCase$(item.InnerText) = StringTable.GetString(40230))
                                Case StringTable.GetString(40242), StringTable.GetString(40266)
                                    _readOnly = (LCase$(item.InnerText) = StringTable.GetString(40294))
                                Case StringTable.GetString(40306)
                                    ' Two different elements write ScrollBarMode. This one maps a
                                    ' yes/no text onto one of two codes through ChooseInt, while
                                    ' the next element maps four texts onto codes 0 to 3. If both
                                    ' appear, the later one in the document wins.
                                    _layout.ScrollBarMode = CByte(Rendering.GridHelpers.ChooseInt(LCase$(item.InnerText) = StringTable.GetString(40330), 1, 2))
                                Case StringTable.GetString(40342)
                                    ' Text that matches none of the four cases leaves
                                    ' ScrollBarMode unchanged. The other multi-choice settings
                                    ' below behave the same way.
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(40368)
                                            _layout.ScrollBarMode = 0
                                        Case StringTable.GetString(40380)
                                            _layout.ScrollBarMode = 1
                                        Case StringTable.GetString(40406)
                                            _layout.ScrollBarMode = 2
                                        Case StringTable.GetString(40424)
                                            _layout.ScrollBarMode = 3
                                    End Select
                                Case StringTable.GetString(40442)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(40482)
                                            _cellBorderStyle = 1
                                        Case StringTable.GetString(40490)
                                            _cellBorderStyle = 1
                                    End Select
                                Case StringTable.GetString(40508)
                                    ' Val reads the leading number, or 0 for non-numeric text, and
                                    ' Math.Max clamps negatives to 0. For example, "-5" gives 0
                                    ' and "12abc" gives 12.
                                    _maxUndoSteps = CInt(Math.Max(0.0, Val(item.InnerText)))
                                Case StringTable.GetString(40530)
                                    ' Scroll mode is always written. It is 1 only for the matching
                                    ' text, and any other text, including empty, resets it to 0.
                                    If LCase$(item.InnerText) = StringTable.GetString(40550) Then
                                        _scrollMode = 1
                                    Else
                                        _scrollMode = 0
                                    End If
                                Case StringTable.GetString(40572)
                                    _layout.HeaderMode = CByte(Rendering.GridHelpers.ChooseInt(LCase$(item.InnerText) = StringTable.GetString(40604), 1, 0))
                                Case StringTable.GetString(40622), StringTable.GetString(40652)
                                    _drawsSecondPass = (LCase$(item.InnerText) = StringTable.GetString(40676))
                                Case StringTable.GetString(40688)
                                    _showFocusRect = (LCase$(item.InnerText) = StringTable.GetString(40716))
                                Case StringTable.GetString(40728)
                                    _showScrollTips = (LCase$(item.InnerText) = StringTable.GetString(40768))
                                Case StringTable.GetString(40780)
                                    _allowUserPaste = (LCase$(item.InnerText) = StringTable.GetString(40810))
                                Case StringTable.GetString(40822)
                                    _isMultiSelect = (LCase$(item.InnerText) = StringTable.GetString(40848))
                                Case StringTable.GetString(40860)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(40884)
                                            _layout.MoveDirection = 0
                                        Case StringTable.GetString(40894)
                                            _layout.MoveDirection = 1
                                        Case StringTable.GetString(40904)
                                            _layout.MoveDirection = 2
                                        Case StringTable.GetString(40914)
                                            _layout.MoveDirection = 3
                                    End Select
                                Case StringTable.GetString(40930)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(40954)
                                            _timeFormatCode = 0
                                        Case StringTable.GetString(40964)
                                            _timeFormatCode = 1
                                        Case StringTable.GetString(40982)
                                            _timeFormatCode = 2
                                        Case StringTable.GetString(40990)
                                            _timeFormatCode = 3
                                    End Select
                                Case StringTable.GetString(41006)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(41042)
                                            _layout.BorderMode = 0
                                        Case StringTable.GetString(41054)
                                            _layout.BorderMode = 1
                                        Case StringTable.GetString(41072)
                                            _layout.BorderMode = 2
                                    End Select
                                Case StringTable.GetString(41100)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(41132)
                                            _dragMode = 1
                                        Case StringTable.GetString(41178), StringTable.GetString(41190)
                                            _dragMode = 2
                                        Case StringTable.GetString(41210), StringTable.GetString(41222)
                                            _dragMode = 3
                                    End Select
                                Case StringTable.GetString(41246)
                                    _layout.AutoFilter = (LCase$(item.InnerText) = StringTable.GetString(41294))
                                Case StringTable.GetString(41306)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(41344), StringTable.GetString(41358)
                                            _selectionMode = 0
                                        Case StringTable.GetString(41370)
                                            _selectionMode = 1
                                        Case StringTable.GetString(41382)
                                            _selectionMode = 2
                                        Case StringTable.GetString(41400)
                                            _selectionMode = 3
                                    End Select
                                Case StringTable.GetString(41412)
                                    _layout.CellDragFill = (LCase$(item.InnerText) = StringTable.GetString(41442))
                                Case StringTable.GetString(41454), StringTable.GetString(41470)
                                    _layout.Locked = (LCase$(item.InnerText) = StringTable.GetString(41490))
                                Case StringTable.GetString(41502)
                                    _allowUserSort = (LCase$(item.InnerText) = StringTable.GetString(41534))
                                Case StringTable.GetString(41546)
                                    _layout.ShowHScroll = (LCase$(item.InnerText) = StringTable.GetString(41588))
                                Case StringTable.GetString(41600)
                                    _layout.ShowVScroll = (LCase$(item.InnerText) = StringTable.GetString(41636))
                                Case StringTable.GetString(41648)
                                    _extendLastColumn = (LCase$(item.InnerText) = StringTable.GetString(41682))
                                Case StringTable.GetString(41694), StringTable.GetString(41730)
                                    _layout.WrapText = (LCase$(item.InnerText) = StringTable.GetString(41764))
                                Case StringTable.GetString(41776)
                                    _displayDateMask = (LCase$(item.InnerText) = StringTable.GetString(41818))
                                Case StringTable.GetString(41830)
                                    _allowUserResizing = (LCase$(item.InnerText) = StringTable.GetString(41870))
                                Case StringTable.GetString(41882)
                                    ' Only error modes from 2 to 15 are accepted; anything outside
                                    ' keeps the previous mode. CInt rounds halves to even, so
                                    ' "7.6" becomes 8 and "2.5" becomes 2.
                                    If Val(item.InnerText) >= 2 And Val(item.InnerText) <= 15 Then
                                        _errorMode = CInt(Val(item.InnerText))
                                    End If
                                Case StringTable.GetString(41918)
                                    _hideSelection = (LCase$(item.InnerText) = StringTable.GetString(41950))
                                Case StringTable.GetString(41962)
                                    _layout.SelectionStyle = CByte(Rendering.GridHelpers.ChooseInt(LCase$(item.InnerText) = StringTable.GetString(42000), 0, 1))
                                Case StringTable.GetString(42014)
                                    ' The raw factor is kept here and rescaled after the loop,
                                    ' once heightScale is known. That is why the flag on the next
                                    ' line is needed.
                                    _layout.RowHeightFactor = CShort(Val(item.InnerText))
                                    rowHeightFactorRead = True
                                Case StringTable.GetString(42050)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(42074)
                                            _layout.ColumnResizeMode = 0
                                        Case StringTable.GetString(42086)
                                            _layout.ColumnResizeMode = 1
                                        Case StringTable.GetString(42110)
                                            _layout.ColumnResizeMode = 2
                                        Case StringTable.GetString(42130)
                                            _layout.ColumnResizeMode = 3
                                    End Select
                                Case StringTable.GetString(42142)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(42172)
                                            _layout.FilterMode = 0
                                        Case StringTable.GetString(42184)
                                            _layout.FilterMode = 1
                                        Case StringTable.GetString(42198)
                                            _layout.FilterMode = 2
                                        Case StringTable.GetString(42218), StringTable.GetString(42230)
                                            _layout.FilterMode = 3
                                    End Select
                                Case StringTable.GetString(42246), StringTable.GetString(42276)
                                    _tooltipsEnabled = (LCase$(item.InnerText) = StringTable.GetString(42308))
                                Case StringTable.GetString(42320)
                                    ' The column limit is clamped to the range 0 to MaxIndex. For
                                    ' example, a negative value becomes 0 and anything above
                                    ' MaxIndex becomes MaxIndex. The bound fixes the size of the
                                    ' arrays allocated after this loop.
                                    _layout.MaxColumn = CInt(Val(item.InnerText))
                                    If _layout.MaxColumn < 0 Then
                                        _layout.MaxColumn = 0
                                    End If
                                    If _layout.MaxColumn > MaxIndex Then
                                        _layout.MaxColumn = MaxIndex
                                    End If
                                Case StringTable.GetString(42332)
                                    ' The row limit gets the same 0 to MaxIndex clamp as the
                                    ' column limit, since it also sizes the arrays allocated
                                    ' below.
                                    _layout.MaxRow = CInt(Val(item.InnerText))
                                    If _layout.MaxRow < 0 Then
                                        _layout.MaxRow = 0
                                    End If
                                    If _layout.MaxRow > MaxIndex Then
                                        _layout.MaxRow = MaxIndex
                                    End If
                                Case StringTable.GetString(42344)
                                    ' Unlike the maximums, the minimum column and row values are
                                    ' stored without any clamping.
                                    _layout.MinColumn = CInt(Val(item.InnerText))
                                Case StringTable.GetString(42366)
                                    _layout.MinRow = CInt(Val(item.InnerText))
                                Case StringTable.GetString(42388)
                                    FrozenRowCount = CInt(Val(item.InnerText))
                                Case StringTable.GetString(42412)
                                    FrozenColumnCount = CInt(Val(item.InnerText))
                                Case StringTable.GetString(42436)
                                    _fixedCount = CInt(Val(item.InnerText))
                                Case StringTable.GetString(42472)
                                    _rowNumberOffset = CInt(Val(item.InnerText))
                                Case StringTable.GetString(42504)
                                    _gridLineMode = CByte(Rendering.GridHelpers.ChooseInt(LCase$(item.InnerText) = StringTable.GetString(42532), 0, 1))
                                Case StringTable.GetString(42556)
                                    _maxTooltipWidth = CShort(Val(item.InnerText))
                                ' Only positive values replace the source density, so 0, negatives
                                ' or non-numeric text keep the current screen value. This also
                                ' keeps the scale division after the loop away from zero.
                                Case StringTable.GetString(42596)
                                    If Val(item.InnerText) > 0 Then
                                        sourceTwipsX = CInt(Val(item.InnerText))
                                    End If
                                Case StringTable.GetString(42634)
                                    If Val(item.InnerText) > 0 Then
                                        sourceTwipsY = CInt(Val(item.InnerText))
                                    End If
                                ' This form gives the density as 1440 divided by the stored value.
                                ' For example, 15 gives 1440 / 15 = 96. On a 120-per-inch screen,
                                ' widthScale is then 120 / 96 = 1.25.
                                Case StringTable.GetString(42672)
                                    If Val(item.InnerText) > 0 Then
                                        sourceTwipsX = CInt(1440 / Val(item.InnerText))
                                    End If
                                Case StringTable.GetString(42716)
                                    If Val(item.InnerText) > 0 Then
                                        sourceTwipsY = CInt(1440 / Val(item.InnerText))
                                    End If
                                ' Selection bounds come from attributes read one at a time. A
                                ' missing attribute leaves that edge of the existing selection
                                ' unchanged, and the values are not checked against the grid size.
                                Case StringTable.GetString(42760)
                                    For Each attr As XmlNode In item.Attributes
                                        Select Case LCase$(attr.Name)
                                            Case StringTable.GetString(42784)
                                                _layout.SelectionRange.MinCol = CInt(Val(attr.InnerText))
                                            Case StringTable.GetString(42796)
                                                _layout.SelectionRange.MinRow = CInt(Val(attr.InnerText))
                                            Case StringTable.GetString(42808)
                                                _layout.SelectionRange.EndColumn = CInt(Val(attr.InnerText))
                                            Case StringTable.GetString(42820)
                                                _layout.SelectionRange.EndRow = CInt(Val(attr.InnerText))
                                        End Select
                                    Next
                                ' Active-range bounds are read the same way as the selection
                                ' bounds: missing attributes keep their old values and nothing is
                                ' range-checked.
                                Case StringTable.GetString(42832)
                                    For Each attr As XmlNode In item.Attributes
                                        Select Case LCase$(attr.Name)
                                            Case StringTable.GetString(42854)
                                                _layout.ActiveRange.MinCol = CInt(Val(attr.InnerText))
                                            Case StringTable.GetString(42866)
                                                _layout.ActiveRange.MinRow = CInt(Val(attr.InnerText))
                                            Case StringTable.GetString(42878)
                                                _layout.ActiveRange.EndColumn = CInt(Val(attr.InnerText))
                                            Case StringTable.GetString(42890)
                                                _layout.ActiveRange.EndRow = CInt(Val(attr.InnerText))
                                        End Select
                                    Next
                            End Select
                            ' Each settings child counts once toward progress. For example, 37
                            ' nodes done out of 200 is 18.5 percent, which CInt rounds to 18.
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(42902), CInt(100 * progressCount / totalNodes))
                        Next
                        ' An allocation failure, such as too little memory for a very large grid,
                        ' returns False before sizeInitialized is set. Every later size-dependent
                        ' section is then refused as well.
                        Try
                            ' ReDim without Preserve discards the old contents and starts every
                            ' element at its default. The handle grid is indexed (MaxRow,
                            ' MaxColumn). _rowInfos gets MaxColumn + 1 entries and _columnInfos
                            ' gets MaxRow + 1, and every later section checks its indices against
                            ' these same bounds.
                            ReDim _cellHandles(_layout.MaxRow, _layout.MaxColumn)
                            ReDim _rowInfos(_layout.MaxColumn)
                            ReDim _columnInfos(_layout.MaxRow)
                        Catch ex As Exception
                            Return False
                        End Try
                        ' The scales convert stored sizes into sizes for this screen. For example,
                        ' a layout saved at 96 and shown at 144 gives 1.5, so a stored width of 80
                        ' becomes 120. The scales are 0 until this point, so a titles section
                        ' placed before the settings section gets heights of 0.
                        widthScale = CSng(Rendering.GridHelpers.PixelsPerInchX / sourceTwipsX)
                        heightScale = CSng(Rendering.GridHelpers.PixelsPerInchY / sourceTwipsY)
                        ' The factor is rescaled only when the document supplied it; an inherited
                        ' factor would already be in screen units.
                        If rowHeightFactorRead Then
                            _layout.RowHeightFactor = CShort(_layout.RowHeightFactor * heightScale)
                        End If
                        ' Every row entry starts at height -1, visible and unlocked. The rows
                        ' section later overrides only the entries it names, and it accepts -1 as
                        ' a height.
                        For index = 0 To _layout.MaxColumn
                            _rowInfos(index).RowHeight = -1
                            _rowInfos(index).Visible = True
                            _rowInfos(index).Locked = False
                        Next
                        ' Entry 0 takes the fixed column width and every other entry takes the
                        ' default width. Widths from the columns section then replace these
                        ' defaults one entry at a time.
                        _columnInfos(0).CellWidth = CInt(_fixedColumnWidth)
                        _columnInfos(0).Visible = True
                        For index = 1 To _layout.MaxRow
                            _columnInfos(index).CellWidth = CInt(_defaultColumnWidth)
                            _columnInfos(index).Visible = True
                        Next
                        ' Size-dependent sections check this flag, so it is set only after every
                        ' array above has been allocated and initialised.
                        sizeInitialized = True
                    ' Print settings section. Header and footer text, position and font are
                    ' gathered into locals that start empty each time, and are placed into a
                    ' header or footer slot only after the loop.
                    Case StringTable.GetString(42928)
                        headerText = ""
                        footerText = ""
                        headerPosition = ""
                        footerPosition = ""
                        headerFont = Nothing
                        footerFont = Nothing
                        For Each item As XmlNode In section.ChildNodes
                            Select Case LCase$(item.Name)
                                Case StringTable.GetString(42950)
                                    printSettings.DocumentName = item.InnerText
                                ' This element is recognized but has no effect apart from counting
                                ' toward progress.
                                Case StringTable.GetString(42978)
                                Case StringTable.GetString(43004)
                                    ' In the package format the page setup element holds a numeric
                                    ' mode that is applied after the loop. In the other format the
                                    ' element itself is passed to ReadLegacyPageSetup, and any
                                    ' exception from that call is swallowed so the rest of the
                                    ' section still loads.
                                    If isPackage Then
                                        pageSetupMode = CInt(Val(item.InnerText))
                                    Else
                                        Try
                                            ReadLegacyPageSetup(CType(item, XmlElement))
                                        Catch ex As Exception
                                        End Try
                                    End If
                                ' These two numbers default to 0 when absent and are used only by
                                ' the ApplyPageSetup call at the end of this section, and only for
                                ' the package format.
                                Case StringTable.GetString(43026)
                                    pageSetupValue1 = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43050)
                                    pageSetupValue2 = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43076)
                                    ' Orientation can come from two elements. This one sets
                                    ' landscape only on an exact match. The later one sets
                                    ' portrait only on its match and landscape otherwise, so empty
                                    ' text there means landscape. The last element in the document
                                    ' wins.
                                    printSettings.Landscape = (LCase$(item.InnerText) = StringTable.GetString(43098))
                                Case StringTable.GetString(43110)
                                    printSettings.LeftHeader = item.InnerText
                                Case StringTable.GetString(43134)
                                    printSettings.CenterHeader = item.InnerText
                                Case StringTable.GetString(43162)
                                    printSettings.RightHeader = item.InnerText
                                Case StringTable.GetString(43188)
                                    printSettings.LeftFooter = item.InnerText
                                Case StringTable.GetString(43212)
                                    printSettings.CenterFooter = item.InnerText
                                Case StringTable.GetString(43240)
                                    printSettings.RightFooter = item.InnerText
                                Case StringTable.GetString(43266)
                                    printSettings.ReportTitle = item.InnerText
                                Case StringTable.GetString(43292)
                                    ' Each header and footer slot can take a font straight from
                                    ' the document through ReadFontFromXml, independently of its
                                    ' text.
                                    printSettings.LeftHeaderFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(43324)
                                    printSettings.CenterHeaderFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(43360)
                                    printSettings.RightHeaderFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(43394)
                                    printSettings.LeftFooterFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(43426)
                                    printSettings.CenterFooterFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(43462)
                                    printSettings.RightFooterFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(43496)
                                    ' Line style text outside the three known values leaves the
                                    ' previous header line style in place. The footer line style
                                    ' below works the same way.
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(43530)
                                            printSettings.HeaderLineStyle = LineStyleEnum.Thin
                                        Case StringTable.GetString(43542)
                                            printSettings.HeaderLineStyle = LineStyleEnum.Thick
                                        Case StringTable.GetString(43556)
                                            printSettings.HeaderLineStyle = LineStyleEnum.Dot
                                    End Select
                                Case StringTable.GetString(43566)
                                    Select Case LCase$(item.InnerText)
                                        Case StringTable.GetString(43600)
                                            printSettings.FooterLineStyle = LineStyleEnum.Thin
                                        Case StringTable.GetString(43612)
                                            printSettings.FooterLineStyle = LineStyleEnum.Thick
                                        Case StringTable.GetString(43626)
                                            printSettings.FooterLineStyle = LineStyleEnum.Dot
                                    End Select
                                Case StringTable.GetString(43636)
                                    ' The general print font is passed through SetFont rather than
                                    ' assigned to a field.
                                    printSettings.SetFont(ReadFontFromXml(CType(item, XmlElement)))
                                Case StringTable.GetString(43670)
                                    ' Margins are stored exactly as read, with no density scaling.
                                    ' Non-numeric text becomes 0 through Val.
                                    printSettings.LeftMargin = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43694)
                                    printSettings.RightMargin = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43720)
                                    printSettings.TopMargin = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43742)
                                    printSettings.BottomMargin = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43770)
                                    printSettings.HeaderMargin = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43798)
                                    printSettings.FooterMargin = CSng(Val(item.InnerText))
                                Case StringTable.GetString(43826)
                                    printSettings.BlackAndWhite = (LCase$(item.InnerText) = StringTable.GetString(43856))
                                Case StringTable.GetString(43868)
                                    printSettings.MirrorMargins = (LCase$(item.InnerText) = StringTable.GetString(43898))
                                Case StringTable.GetString(43910)
                                    printSettings.PrintFixedRow = (LCase$(item.InnerText) = StringTable.GetString(43940))
                                Case StringTable.GetString(43952)
                                    printSettings.PrintFixedColumn = (LCase$(item.InnerText) = StringTable.GetString(43988))
                                Case StringTable.GetString(44000)
                                    printSettings.PrintGridLines = (LCase$(item.InnerText) = StringTable.GetString(44032))
                                Case StringTable.GetString(44044)
                                    printSettings.PrintCellBorders = (LCase$(item.InnerText) = StringTable.GetString(44080))
                                Case StringTable.GetString(44092)
                                    printSettings.CenterHorizontally = (LCase$(item.InnerText) = StringTable.GetString(44132))
                                Case StringTable.GetString(44144)
                                    printSettings.CenterVertically = (LCase$(item.InnerText) = StringTable.GetString(44180))
                                Case StringTable.GetString(44192)
                                    printSettings.FirstPageNumber = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44226)
                                    printSettings.PrintTitleRows = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44258)
                                    printSettings.PrintTitleColumns = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44296)
                                    printSettings.PrintBottomTitleRows = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44340)
                                    printSettings.PrintRows = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44362)
                                    printSettings.PrintColumns = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44390)
                                    printSettings.ThinBorderLineWidth = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44432)
                                    printSettings.ThickBorderLineWidth = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44476)
                                    ' Zoom and the numeric print options are truncated to whole
                                    ' numbers with CInt and not range-checked.
                                    printSettings.Zoom = CInt(Val(item.InnerText))
                                Case StringTable.GetString(44488)
                                    If LCase$(item.InnerText) = StringTable.GetString(44514) Then
                                        printSettings.Landscape = False
                                    Else
                                        printSettings.Landscape = True
                                    End If
                                ' Text, position and font for one header and one footer are
                                ' collected here. In the package format the position decides which
                                ' of the three slots they fill.
                                Case StringTable.GetString(44534)
                                    headerText = item.InnerText
                                Case StringTable.GetString(44550)
                                    headerPosition = item.InnerText
                                Case StringTable.GetString(44584)
                                    headerFont = ReadFontFromXml(CType(item, XmlElement))
                                Case StringTable.GetString(44608)
                                    footerText = item.InnerText
                                Case StringTable.GetString(44624)
                                    footerPosition = item.InnerText
                                Case StringTable.GetString(44658)
                                    footerFont = ReadFontFromXml(CType(item, XmlElement))
                            End Select
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(44682), CInt(100 * progressCount / totalNodes))
                        Next
                        ' Placement happens only in the package format, after every child is read,
                        ' so the position element can come before or after its text. A position
                        ' matching none of the three names assigns nothing.
                        If isPackage Then
                            Select Case LCase$(headerPosition)
                                Case StringTable.GetString(44708)
                                    printSettings.LeftHeader = headerText
                                    ' If no header font element was read, headerFont is still
                                    ' Nothing, and Nothing is written into the chosen slot's font.
                                    printSettings.LeftHeaderFont = headerFont
                                Case StringTable.GetString(44720)
                                    printSettings.CenterHeader = headerText
                                    printSettings.CenterHeaderFont = headerFont
                                Case StringTable.GetString(44736)
                                    printSettings.RightHeader = headerText
                                    printSettings.RightHeaderFont = headerFont
                            End Select
                            Select Case LCase$(footerPosition)
                                Case StringTable.GetString(44750)
                                    printSettings.LeftFooter = footerText
                                    printSettings.LeftFooterFont = footerFont
                                Case StringTable.GetString(44762)
                                    printSettings.CenterFooter = footerText
                                    printSettings.CenterFooterFont = footerFont
                                Case StringTable.GetString(44778)
                                    printSettings.RightFooter = footerText
                                    printSettings.RightFooterFont = footerFont
                            End Select
                            ' Runs after the whole section, so the mode and both values are
                            ' complete whatever order their elements came in. Absent values arrive
                            ' as 0.
                            ApplyPageSetup(pageSetupMode, pageSetupValue1, pageSetupValue2)
                        End If
                    ' Titles section. Each child becomes a new ReportTitle, built from its own
                    ' children, and is appended to reportTitles. Existing titles are not cleared,
                    ' and a child with no recognized fields still adds a title with default
                    ' values.
                    Case StringTable.GetString(44792)
                        For Each item As XmlNode In section.ChildNodes
                            title = New ReportTitle
                            For Each child As XmlNode In item.ChildNodes
                                Select Case LCase$(child.Name)
                                    Case StringTable.GetString(44820)
                                        title.Text = child.InnerText
                                    Case StringTable.GetString(44832)
                                        title.ImageKey = child.InnerText
                                    Case StringTable.GetString(44852)
                                        ' Title heights are scaled by heightScale, which holds a
                                        ' real value only after the settings section. For example,
                                        ' a stored 40 at scale 1.25 gives 50.
                                        title.Height = CInt(Val(child.InnerText) * heightScale)
                                    Case StringTable.GetString(44868)
                                        title.PrintOnAllPages = (LCase$(child.InnerText) = StringTable.GetString(44902))
                                    Case StringTable.GetString(44914)
                                        title.Color = ReadColorFromXml(CType(child, XmlElement))
                                    Case StringTable.GetString(44928)
                                        title.Font = ReadFontFromXml(CType(child, XmlElement))
                                    Case StringTable.GetString(44940)
                                        Select Case LCase$(child.InnerText)
                                            Case StringTable.GetString(44954)
                                                title.Align = HorizontalAlignment.Left
                                            Case StringTable.GetString(44966)
                                                title.Align = HorizontalAlignment.Center
                                            Case StringTable.GetString(44982)
                                                title.Align = HorizontalAlignment.Right
                                        End Select
                                    Case StringTable.GetString(44996)
                                        Select Case LCase$(child.InnerText)
                                            Case StringTable.GetString(45014)
                                                title.AlignTo = AlignToEnum.Grid
                                            Case StringTable.GetString(45026)
                                                title.AlignTo = AlignToEnum.Margin
                                        End Select
                                End Select
                                ' Title children and the title itself each add one to progress,
                                ' matching the other nested sections.
                                progressCount = progressCount + 1
                                RaisePercentComplete(StringTable.GetString(45042), CInt(100 * progressCount / totalNodes))
                            Next
                            reportTitles.Add(title)
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(45068), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Columns section. Entries need the arrays from the settings section. Each
                    ' item names its column with an index attribute, and its children set the
                    ' type, format, barcode, width, alignment and visibility of that entry.
                    Case StringTable.GetString(45094)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            ' Starts at -1, so an item without the index attribute fails the
                            ' bounds check and is skipped, although it is still counted for
                            ' progress.
                            colIndex = -1
                            For Each attr As XmlNode In item.Attributes
                                If LCase$(attr.Name) = StringTable.GetString(45112) Then
                                    colIndex = CInt(Val(attr.InnerText))
                                End If
                            Next
                            ' Accepted indices run from 0 to _layout.MaxRow, the upper bound of
                            ' _columnInfos. Items outside that range are ignored without an error.
                            If colIndex >= 0 AndAlso colIndex <= _layout.MaxRow Then
                                For Each child As XmlNode In item.ChildNodes
                                    Select Case LCase$(child.Name)
                                        Case StringTable.GetString(45122)
                                            ' Text maps to Kind2 codes 0 to 5 and 7 to 9, with two
                                            ' texts sharing 3. Unmatched text leaves the code as
                                            ' it was.
                                            Select Case LCase$(child.InnerText)
                                                Case StringTable.GetString(45134)
                                                    _columnInfos(colIndex).Kind2 = 0
                                                Case StringTable.GetString(45152)
                                                    _columnInfos(colIndex).Kind2 = 1
                                                Case StringTable.GetString(45172)
                                                    _columnInfos(colIndex).Kind2 = 2
                                                Case StringTable.GetString(45192), StringTable.GetString(45212)
                                                    _columnInfos(colIndex).Kind2 = 3
                                                Case StringTable.GetString(45224)
                                                    _columnInfos(colIndex).Kind2 = 4
                                                Case StringTable.GetString(45240)
                                                    _columnInfos(colIndex).Kind2 = 5
                                                Case StringTable.GetString(45262)
                                                    _columnInfos(colIndex).Kind2 = 7
                                                Case StringTable.GetString(45274)
                                                    _columnInfos(colIndex).Kind2 = 8
                                                Case StringTable.GetString(45294)
                                                    _columnInfos(colIndex).Kind2 = 9
                                            End Select
                                        Case StringTable.GetString(45312)
                                            Select Case LCase$(child.InnerText)
                                                Case StringTable.GetString(45324)
                                                    _columnInfos(colIndex).FormatKind = 0
                                                Case StringTable.GetString(45342), StringTable.GetString(45358)
                                                    _columnInfos(colIndex).FormatKind = 1
                                                Case StringTable.GetString(45370)
                                                    _columnInfos(colIndex).FormatKind = 2
                                                Case StringTable.GetString(45388)
                                                    _columnInfos(colIndex).FormatKind = 3
                                                Case StringTable.GetString(45404)
                                                    _columnInfos(colIndex).FormatKind = 4
                                                Case StringTable.GetString(45418)
                                                    _columnInfos(colIndex).FormatKind = 5
                                                Case StringTable.GetString(45432)
                                                    ' The same text gives format 2 in the package format
                                                    ' and 6 in the other format, so one saved value is
                                                    ' read differently depending on the root element.
                                                    If isPackage Then
                                                        _columnInfos(colIndex).FormatKind = 2
                                                    Else
                                                        _columnInfos(colIndex).FormatKind = 6
                                                    End If
                                                Case StringTable.GetString(45450)
                                                    _columnInfos(colIndex).FormatKind = 6
                                            End Select
                                        Case StringTable.GetString(45464)
                                            Select Case LCase$(child.InnerText)
                                                Case StringTable.GetString(45490)
                                                    _columnInfos(colIndex).BarcodeType = 0
                                                Case StringTable.GetString(45508)
                                                    _columnInfos(colIndex).BarcodeType = 1
                                                Case StringTable.GetString(45524)
                                                    _columnInfos(colIndex).BarcodeType = 2
                                                Case StringTable.GetString(45544)
                                                    _columnInfos(colIndex).BarcodeType = 3
                                                Case StringTable.GetString(45564)
                                                    _columnInfos(colIndex).BarcodeType = 4
                                                Case StringTable.GetString(45584)
                                                    _columnInfos(colIndex).BarcodeType = 5
                                                Case StringTable.GetString(45600)
                                                    _columnInfos(colIndex).BarcodeType = 6
                                                Case StringTable.GetString(45614)
                                                    _columnInfos(colIndex).BarcodeType = 7
                                            End Select
                                        ' Negative widths are ignored. Other widths are scaled to
                                        ' this screen, so 100 at widthScale 1.25 becomes 125.
                                        Case StringTable.GetString(45648)
                                            If Val(child.InnerText) >= 0 Then
                                                _columnInfos(colIndex).CellWidth = CInt(Val(child.InnerText) * widthScale)
                                            End If
                                        Case StringTable.GetString(45662)
                                            If Val(child.InnerText) >= 0 Then
                                                _columnInfos(colIndex).DecimalPlaces = CShort(Val(child.InnerText))
                                            End If
                                        Case StringTable.GetString(45678)
                                            If Val(child.InnerText) >= 0 Then
                                                ' CByte accepts only 0 to 255, so a longer stored
                                                ' length raises an overflow that this method does
                                                ' not catch.
                                                _columnInfos(colIndex).MaxLength = CByte(Val(child.InnerText))
                                            End If
                                        Case StringTable.GetString(45708)
                                            ' The format string is passed to ParseColumnFormat,
                                            ' and the index it returns is stored for the column.
                                            _columnInfos(colIndex).FormatIndex = ParseColumnFormat(child.InnerText)
                                        Case StringTable.GetString(45736)
                                            ' Alignment is a bit field that starts at 0 after the
                                            ' settings ReDim. A prefix test sets the low two bits
                                            ' to 1, 2 or 3, and a suffix test then ORs in 4, 8 or
                                            ' 12. For example, text that passes the first prefix
                                            ' and first suffix tests gives 1 Or 4 = 5.
                                            Select Case True
                                                Case LCase$(Strings.Left(child.InnerText, 4)) = StringTable.GetString(45758)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 1)
                                                Case LCase$(Strings.Left(child.InnerText, 6)) = StringTable.GetString(45770)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 2)
                                                Case LCase$(Strings.Left(child.InnerText, 5)) = StringTable.GetString(45786)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 3)
                                            End Select
                                            ' Select Case True stops at the first suffix that
                                            ' matches. Because ORs only add bits, repeating the
                                            ' element can combine codes, for example 1 then 2
                                            ' gives 3.
                                            Select Case True
                                                Case LCase$(Strings.Right(child.InnerText, 3)) = StringTable.GetString(45800)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 4)
                                                Case LCase$(Strings.Right(child.InnerText, 6)) = StringTable.GetString(45810)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 8)
                                                Case LCase$(Strings.Right(child.InnerText, 6)) = StringTable.GetString(45826)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 12)
                                            End Select
                                        ' Two single flags, 16 and 32, are added only on an exact
                                        ' text match and are never cleared by this loop.
                                        Case StringTable.GetString(45842)
                                            If LCase$(child.InnerText) = StringTable.GetString(45858) Then
                                                _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 16)
                                            End If
                                        Case StringTable.GetString(45870)
                                            If LCase$(child.InnerText) = StringTable.GetString(45888) Then
                                                _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 32)
                                            End If
                                        ' Bits 6 and 7 hold a three-way code of 64, 128 or 192.
                                        ' The first listed text is matched on purpose and adds
                                        ' nothing, leaving both bits clear.
                                        Case StringTable.GetString(45902)
                                            Select Case LCase$(child.InnerText)
                                                Case StringTable.GetString(45940)
                                                Case StringTable.GetString(45952)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 64)
                                                Case StringTable.GetString(45974)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 128)
                                                Case StringTable.GetString(45998)
                                                    _columnInfos(colIndex).Alignment = CByte(_columnInfos(colIndex).Alignment Or 192)
                                            End Select
                                        ' Columns start visible, so only the one matching text
                                        ' hides the column; any other text leaves it visible.
                                        Case StringTable.GetString(46018)
                                            Select Case LCase$(child.InnerText)
                                                Case StringTable.GetString(46036)
                                                    _columnInfos(colIndex).Visible = False
                                            End Select
                                    End Select
                                    progressCount = progressCount + 1
                                    RaisePercentComplete(StringTable.GetString(46050), CInt(100 * progressCount / totalNodes))
                                Next
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(46076), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Rows section. Each item's text is the row index, and its attributes set
                    ' height, visibility and lock state for that entry of _rowInfos.
                    Case StringTable.GetString(46102)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            ' The index is converted with CInt straight from the text, not through
                            ' Val. Non-numeric text therefore raises an exception out of this
                            ' method instead of becoming 0.
                            rowIndex = CInt(item.InnerText)
                            ' Accepted indices run from 0 to _layout.MaxColumn, the upper bound of
                            ' _rowInfos.
                            If rowIndex >= 0 AndAlso rowIndex <= _layout.MaxColumn Then
                                For Each attr As XmlNode In item.Attributes
                                    Select Case LCase$(attr.Name)
                                        Case StringTable.GetString(46114)
                                            ' -1 is accepted as well as non-negative heights. The
                                            ' value is multiplied by heightScale and converted
                                            ' with CShort, so 20 at scale 1.5 becomes 30.
                                            If Val(attr.InnerText) >= -1 Then
                                                _rowInfos(rowIndex).RowHeight = CShort(Val(attr.InnerText) * heightScale)
                                            End If
                                        Case StringTable.GetString(46130)
                                            ' The visibility attribute always writes a value. Only
                                            ' the matching text keeps the row visible, and any
                                            ' other text hides it.
                                            _rowInfos(rowIndex).Visible = (LCase$(attr.InnerText) = StringTable.GetString(46148))
                                        Case StringTable.GetString(46160)
                                            _rowInfos(rowIndex).Locked = (LCase$(attr.InnerText) = StringTable.GetString(46176))
                                    End Select
                                Next
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(46188), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Font table section. Fonts are numbered by their position in the section,
                    ' starting at 0, and each item's attributes set the name, size and style bits.
                    Case StringTable.GetString(46214)
                        index = 0
                        For Each item As XmlNode In section.ChildNodes
                            ' The table grows by one entry per item, so after the loop it holds
                            ' exactly as many entries as there were items.
                            ReDim Preserve _fontTable(index)
                            For Each attr As XmlNode In item.Attributes
                                Select Case LCase$(attr.Name)
                                    Case StringTable.GetString(46228)
                                        _fontTable(index).FontName = attr.InnerText
                                    Case StringTable.GetString(46248)
                                        _fontTable(index).FontSize = CSng(Val(attr.InnerText))
                                    Case StringTable.GetString(46260)
                                        ' Each style attribute ORs in its own bit of 1, 2, 4 or 8,
                                        ' and only when the text matches exactly. Two matching
                                        ' attributes give, for example, 1 Or 4 = 5.
                                        If LCase$(attr.InnerText) = StringTable.GetString(46272) Then
                                            _fontTable(index).FontStyleBits = CByte(_fontTable(index).FontStyleBits Or 1)
                                        End If
                                    Case StringTable.GetString(46284)
                                        If LCase$(attr.InnerText) = StringTable.GetString(46300) Then
                                            _fontTable(index).FontStyleBits = CByte(_fontTable(index).FontStyleBits Or 2)
                                        End If
                                    Case StringTable.GetString(46312)
                                        If LCase$(attr.InnerText) = StringTable.GetString(46334) Then
                                            _fontTable(index).FontStyleBits = CByte(_fontTable(index).FontStyleBits Or 4)
                                        End If
                                    Case StringTable.GetString(46346)
                                        If LCase$(attr.InnerText) = StringTable.GetString(46376) Then
                                            _fontTable(index).FontStyleBits = CByte(_fontTable(index).FontStyleBits Or 8)
                                        End If
                                End Select
                            Next
                            index = index + 1
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(46388), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Style table section. It is skipped when there are no children, which leaves
                    ' the existing style table untouched.
                    Case StringTable.GetString(46414)
                        If section.ChildNodes.Count > 0 Then
                            ' LastStyleIndex is one less than the number of child nodes. For
                            ' example, 5 styles give 4, which is also the upper bound of the
                            ' freshly allocated table.
                            _layout.LastStyleIndex = CShort(section.ChildNodes.Count - 1)
                            ' ReDim without Preserve zeroes every style entry, so the OR
                            ' operations below build each field from 0.
                            ReDim _styleTable(section.ChildNodes.Count - 1)
                            index = 0
                            For Each item As XmlNode In section.ChildNodes
                                ' Black is the background used when a style has no background
                                ' element; the element, if present, overwrites it.
                                _styleTable(index).BoxBackColor = Color.Black
                                For Each child As XmlNode In item.ChildNodes
                                    Select Case LCase$(child.Name)
                                        Case StringTable.GetString(46430)
                                            For Each attr As XmlNode In child.Attributes
                                                Select Case LCase$(attr.Name)
                                                    ' The border element's attributes pack four 2-bit
                                                    ' codes into BoxTop: values 1 to 3 in bits 0 and 1,
                                                    ' 4 to 12 in bits 2 and 3, 16 to 48 in bits 4 and 5,
                                                    ' and 64 to 192 in bits 6 and 7. For example, codes
                                                    ' 2 and 1 in the first two slots give 2 Or 4 = 6.
                                                    Case StringTable.GetString(46446)
                                                        Select Case LCase$(attr.InnerText)
                                                            Case StringTable.GetString(46458)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 1)
                                                            Case StringTable.GetString(46470)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 2)
                                                            Case StringTable.GetString(46484)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 3)
                                                        End Select
                                                    Case StringTable.GetString(46494)
                                                        Select Case LCase$(attr.InnerText)
                                                            Case StringTable.GetString(46508)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 4)
                                                            Case StringTable.GetString(46520)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 8)
                                                            Case StringTable.GetString(46534)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 12)
                                                        End Select
                                                    Case StringTable.GetString(46544)
                                                        Select Case LCase$(attr.InnerText)
                                                            Case StringTable.GetString(46554)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 16)
                                                            Case StringTable.GetString(46566)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 32)
                                                            Case StringTable.GetString(46580)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 48)
                                                        End Select
                                                    Case StringTable.GetString(46590)
                                                        Select Case LCase$(attr.InnerText)
                                                            Case StringTable.GetString(46606)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 64)
                                                            Case StringTable.GetString(46618)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 128)
                                                            Case StringTable.GetString(46632)
                                                                _styleTable(index).BoxTop = CByte(_styleTable(index).BoxTop Or 192)
                                                        End Select
                                                    ' The last two border attributes fill BoxRight's two
                                                    ' low 2-bit fields, with 1 to 3 and 4 to 12. Bit 16
                                                    ' of BoxRight is set separately by a later child
                                                    ' element.
                                                    Case StringTable.GetString(46642)
                                                        Select Case LCase$(attr.InnerText)
                                                            Case StringTable.GetString(46666)
                                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 1)
                                                            Case StringTable.GetString(46678)
                                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 2)
                                                            Case StringTable.GetString(46692)
                                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 3)
                                                        End Select
                                                    Case StringTable.GetString(46702)
                                                        Select Case LCase$(attr.InnerText)
                                                            Case StringTable.GetString(46730)
                                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 4)
                                                            Case StringTable.GetString(46742)
                                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 8)
                                                            Case StringTable.GetString(46756)
                                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 12)
                                                        End Select
                                                End Select
                                            Next
                                        ' BoxLeft gets the same prefix and suffix coding as column
                                        ' alignment: 1 to 3 from the start of the text, then 4, 8
                                        ' or 12 from its end. Only the first match in each Select
                                        ' Case True counts.
                                        Case StringTable.GetString(46766)
                                            Select Case True
                                                Case LCase$(Strings.Left(child.InnerText, 4)) = StringTable.GetString(46788)
                                                    _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 1)
                                                Case LCase$(Strings.Left(child.InnerText, 6)) = StringTable.GetString(46800)
                                                    _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 2)
                                                Case LCase$(Strings.Left(child.InnerText, 5)) = StringTable.GetString(46816)
                                                    _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 3)
                                            End Select
                                            Select Case True
                                                Case LCase$(Strings.Right(child.InnerText, 3)) = StringTable.GetString(46830)
                                                    _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 4)
                                                Case LCase$(Strings.Right(child.InnerText, 6)) = StringTable.GetString(46840)
                                                    _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 8)
                                                Case LCase$(Strings.Right(child.InnerText, 6)) = StringTable.GetString(46856)
                                                    _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 12)
                                            End Select
                                        ' Four single-bit flags, 16, 32, 64 and 128, complete
                                        ' BoxLeft. Each is set only on an exact text match.
                                        Case StringTable.GetString(46872)
                                            If LCase$(child.InnerText) = StringTable.GetString(46888) Then
                                                _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 16)
                                            End If
                                        Case StringTable.GetString(46900)
                                            If LCase$(child.InnerText) = StringTable.GetString(46912) Then
                                                _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 32)
                                            End If
                                        Case StringTable.GetString(46924)
                                            If LCase$(child.InnerText) = StringTable.GetString(46944) Then
                                                _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 64)
                                            End If
                                        Case StringTable.GetString(46956)
                                            If LCase$(child.InnerText) = StringTable.GetString(46978) Then
                                                _styleTable(index).BoxLeft = CByte(_styleTable(index).BoxLeft Or 128)
                                            End If
                                        ' BoxBottom holds a code from 0 to 6 rather than separate
                                        ' bits. The table starts at 0, so a single element leaves
                                        ' exactly that code, such as 5. The first listed text
                                        ' matches on purpose and keeps 0.
                                        Case StringTable.GetString(46992)
                                            Select Case LCase$(child.InnerText)
                                                Case StringTable.GetString(47004)
                                                Case StringTable.GetString(47022), StringTable.GetString(47038)
                                                    _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 1)
                                                Case StringTable.GetString(47050)
                                                    _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 2)
                                                Case StringTable.GetString(47068)
                                                    _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 3)
                                                Case StringTable.GetString(47084)
                                                    _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 4)
                                                Case StringTable.GetString(47098)
                                                    _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 5)
                                                ' This text gives code 2 in the package format and
                                                ' code 6 in the other format.
                                                Case StringTable.GetString(47112)
                                                    If isPackage Then
                                                        _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 2)
                                                    Else
                                                        _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 6)
                                                    End If
                                                Case StringTable.GetString(47130)
                                                    _styleTable(index).BoxBottom = CByte(_styleTable(index).BoxBottom Or 6)
                                            End Select
                                        Case StringTable.GetString(47144)
                                            If LCase$(child.InnerText) = StringTable.GetString(47170) Then
                                                _styleTable(index).BoxRight = CByte(_styleTable(index).BoxRight Or 16)
                                            End If
                                        Case StringTable.GetString(47190)
                                            _styleTable(index).BoxBackColor = ReadColorFromXml(CType(child, XmlElement))
                                        Case StringTable.GetString(47212)
                                            _styleTable(index).BoxForeColor = ReadColorFromXml(CType(child, XmlElement))
                                    End Select
                                    progressCount = progressCount + 1
                                    RaisePercentComplete(StringTable.GetString(47234), CInt(100 * progressCount / totalNodes))
                                Next
                                index = index + 1
                                progressCount = progressCount + 1
                                RaisePercentComplete(StringTable.GetString(47260), CInt(100 * progressCount / totalNodes))
                            Next
                        End If
                    ' Cells section. Each item is one cell whose text is the formula and whose
                    ' attributes give its position, font, style, flags, barcode, comment and tag.
                    ' Only cells inside the grid are stored.
                    Case StringTable.GetString(47286)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            ' The same cell structure is reused for every item, so every field is
                            ' reset first. Without this, a missing attribute would carry over from
                            ' the previous cell. Row and column start at -1 so a cell without a
                            ' position is rejected.
                            cell.Row = -1
                            cell.Column = -1
                            cell.Formula = item.InnerText
                            cell.Comment = ""
                            cell.Tag = ""
                            cell.FontIndex = 0
                            cell.StyleIndex = 0
                            cell.BarcodeType = 0
                            ' Cells with no flags attribute get 6 as their flags value.
                            cell.Flags = 6
                            For Each attr As XmlNode In item.Attributes
                                Select Case LCase$(attr.Name)
                                    Case StringTable.GetString(47300)
                                        cell.Row = CInt(Val(attr.InnerText))
                                    Case StringTable.GetString(47310)
                                        cell.Column = CInt(Val(attr.InnerText))
                                    Case StringTable.GetString(47320)
                                        cell.FontIndex = CShort(Val(attr.InnerText))
                                    Case StringTable.GetString(47332)
                                        cell.StyleIndex = CShort(Val(attr.InnerText))
                                    Case StringTable.GetString(47346)
                                        ' Only the low four bits are kept, so 31 becomes 31 And 15
                                        ' = 15. CByte accepts only 0 to 255, and larger numbers
                                        ' raise an overflow that is not caught here.
                                        cell.Flags = CByte(CByte(Val(attr.InnerText)) And 15)
                                    Case StringTable.GetString(47358)
                                        cell.BarcodeType = CByte(Val(attr.InnerText))
                                    Case StringTable.GetString(47384)
                                        cell.Comment = attr.InnerText
                                    Case StringTable.GetString(47394)
                                        cell.Tag = attr.InnerText
                                    Case StringTable.GetString(47412)
                                        ' This attribute adds bit 64. The flags attribute replaces
                                        ' Flags outright, so bit 64 survives only when this
                                        ' attribute comes after it in document order.
                                        If LCase$(attr.InnerText) = StringTable.GetString(47432) Then
                                            cell.Flags = CByte(cell.Flags Or 64)
                                        End If
                                End Select
                            Next
                            ' Row is checked against _layout.MaxColumn and Column against
                            ' _layout.MaxRow, the same bounds the row and column sections use.
                            ' Cells outside them are skipped silently.
                            If cell.Row >= 0 AndAlso cell.Row <= _layout.MaxColumn AndAlso cell.Column >= 0 AndAlso cell.Column <= _layout.MaxRow Then
                                StoreCell(cell, False)
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(47444), CInt(100 * progressCount / totalNodes))
                        Next
                        ' Set even when the section had no items, so a later charts section can
                        ' run.
                        cellsLoaded = True
                    ' Charts section. It needs both the sized arrays and the stored cells. Each
                    ' chart is anchored at a row and column given by attributes, reads its data
                    ' range from one child, and is then configured from its remaining children.
                    Case StringTable.GetString(47470)
                        If Not sizeInitialized OrElse Not cellsLoaded Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            rowIndex = -1
                            colIndex = -1
                            For Each attr As XmlNode In item.Attributes
                                Select Case LCase$(attr.Name)
                                    Case StringTable.GetString(47486)
                                        rowIndex = CInt(Val(attr.InnerText))
                                    Case StringTable.GetString(47496)
                                        colIndex = CInt(Val(attr.InnerText))
                                End Select
                            Next
                            ' Both anchor indices must be at least 1, so row 0 and column 0 can
                            ' never hold a chart, even though the other sections accept index 0.
                            If rowIndex > 0 AndAlso rowIndex <= _layout.MaxColumn AndAlso colIndex > 0 AndAlso colIndex <= _layout.MaxRow Then
                                ' The data range resets to all zeros for each chart. Without a
                                ' data-range child the chart therefore gets the range (0,0)-(0,0),
                                ' which passes the bounds check below.
                                chartRange.MinCol = 0
                                chartRange.MinRow = 0
                                chartRange.EndColumn = 0
                                chartRange.EndRow = 0
                                For Each child As XmlNode In item.ChildNodes
                                    ' Only the first child with the data-range name is read. Exit
                                    ' For stops the scan there, so children before it count toward
                                    ' progress and the matching one does not.
                                    If LCase$(child.Name) = StringTable.GetString(47506) Then
                                        For Each attr As XmlNode In child.Attributes
                                            Select Case LCase$(attr.Name)
                                                Case StringTable.GetString(47530)
                                                    chartRange.MinCol = CInt(Val(attr.InnerText))
                                                Case StringTable.GetString(47542)
                                                    chartRange.MinRow = CInt(Val(attr.InnerText))
                                                Case StringTable.GetString(47554)
                                                    chartRange.EndColumn = CInt(Val(attr.InnerText))
                                                Case StringTable.GetString(47566)
                                                    chartRange.EndRow = CInt(Val(attr.InnerText))
                                            End Select
                                        Next
                                        Exit For
                                    End If
                                    progressCount = progressCount + 1
                                    RaisePercentComplete(StringTable.GetString(47578), CInt(100 * progressCount / totalNodes))
                                Next
                                ' Column edges are checked against _layout.MaxColumn and row edges
                                ' against _layout.MaxRow. A chart whose range fails is not created
                                ' at all, and its other settings are ignored.
                                If chartRange.MinCol >= 0 AndAlso chartRange.MinCol <= _layout.MaxColumn _
                                AndAlso chartRange.EndColumn >= 0 AndAlso chartRange.EndColumn <= _layout.MaxColumn _
                                AndAlso chartRange.MinRow >= 0 AndAlso chartRange.MinRow <= _layout.MaxRow _
                                AndAlso chartRange.EndRow >= 0 AndAlso chartRange.EndRow <= _layout.MaxRow Then
                                    ' The chart must exist before any property is set, so AddChart
                                    ' runs first and the data source is attached before the
                                    ' property loop.
                                    AddChart(rowIndex, colIndex)
                                    Chart(rowIndex, colIndex).SetDataSource(chartRange.MinCol, chartRange.MinRow, chartRange.EndColumn, chartRange.EndRow)
                                    ' A second pass over all children applies the display
                                    ' properties. Their order in the document does not matter, and
                                    ' a repeated property keeps its last value.
                                    For Each child As XmlNode In item.ChildNodes
                                        Select Case LCase$(child.Name)
                                            Case StringTable.GetString(47604)
                                                Chart(rowIndex, colIndex).AxesColor = ReadColorFromXml(CType(child, XmlElement))
                                            Case StringTable.GetString(47626)
                                                Chart(rowIndex, colIndex).GridLinesColor = ReadColorFromXml(CType(child, XmlElement))
                                            Case StringTable.GetString(47658)
                                                Chart(rowIndex, colIndex).WallColor = ReadColorFromXml(CType(child, XmlElement))
                                            Case StringTable.GetString(47680)
                                                Chart(rowIndex, colIndex).DisplayAxes = (LCase$(child.InnerText) = StringTable.GetString(47706))
                                            Case StringTable.GetString(47718)
                                                Select Case LCase$(child.InnerText)
                                                    Case StringTable.GetString(47756)
                                                        Chart(rowIndex, colIndex).DisplayAxesLabels = SelraVex.Chart.AxesLabelsEnum.None
                                                    Case StringTable.GetString(47768)
                                                        Chart(rowIndex, colIndex).DisplayAxesLabels = SelraVex.Chart.AxesLabelsEnum.XAxis
                                                    Case StringTable.GetString(47782)
                                                        Chart(rowIndex, colIndex).DisplayAxesLabels = SelraVex.Chart.AxesLabelsEnum.YAxis
                                                    Case StringTable.GetString(47796)
                                                        Chart(rowIndex, colIndex).DisplayAxesLabels = SelraVex.Chart.AxesLabelsEnum.Both
                                                End Select
                                            Case StringTable.GetString(47808)
                                                Chart(rowIndex, colIndex).DisplayCategoryName = (LCase$(child.InnerText) = StringTable.GetString(47850))
                                            Case StringTable.GetString(47862)
                                                Chart(rowIndex, colIndex).DisplayGridLines = (LCase$(child.InnerText) = StringTable.GetString(47898))
                                            Case StringTable.GetString(47910)
                                                Chart(rowIndex, colIndex).DisplayLegend = (LCase$(child.InnerText) = StringTable.GetString(47940))
                                            Case StringTable.GetString(47952)
                                                Chart(rowIndex, colIndex).DisplayDataLabels = (LCase$(child.InnerText) = StringTable.GetString(47990))
                                            Case StringTable.GetString(48002)
                                                Chart(rowIndex, colIndex).HideDecimalAxisLabel = (LCase$(child.InnerText) = StringTable.GetString(48046))
                                            Case StringTable.GetString(48058)
                                                Chart(rowIndex, colIndex).ScaleFont = (LCase$(child.InnerText) = StringTable.GetString(48080))
                                            Case StringTable.GetString(48092)
                                                Select Case LCase$(child.InnerText)
                                                    Case StringTable.GetString(48114)
                                                        Chart(rowIndex, colIndex).ChartType = SelraVex.Chart.ChartTypeEnum.ColumnClustered
                                                    Case StringTable.GetString(48148)
                                                        Chart(rowIndex, colIndex).ChartType = SelraVex.Chart.ChartTypeEnum.Line
                                                    Case StringTable.GetString(48160)
                                                        Chart(rowIndex, colIndex).ChartType = SelraVex.Chart.ChartTypeEnum.Pie
                                                    Case StringTable.GetString(48170), StringTable.GetString(48208)
                                                        Chart(rowIndex, colIndex).ChartType = SelraVex.Chart.ChartTypeEnum.ColumnClustered3D
                                                    Case StringTable.GetString(48246), StringTable.GetString(48262)
                                                        Chart(rowIndex, colIndex).ChartType = SelraVex.Chart.ChartTypeEnum.Line3D
                                                    Case StringTable.GetString(48278), StringTable.GetString(48292)
                                                        Chart(rowIndex, colIndex).ChartType = SelraVex.Chart.ChartTypeEnum.Pie3D
                                                End Select
                                            Case StringTable.GetString(48306)
                                                ' ChooseInt picks one of two plot codes depending on
                                                ' whether the text matches. The result is converted
                                                ' to the chart's plot enumeration.
                                                Chart(rowIndex, colIndex).PlotBy = CType(CByte(Rendering.GridHelpers.ChooseInt(LCase$(child.InnerText) = StringTable.GetString(48322), 0, 1)), Chart.PlotTypeEnum)
                                            Case StringTable.GetString(48340)
                                                Chart(rowIndex, colIndex).LineWidth = CInt(Val(child.InnerText))
                                            Case StringTable.GetString(48362)
                                                Chart(rowIndex, colIndex).XAxisLabelAngle = CInt(Val(child.InnerText))
                                            Case StringTable.GetString(48396)
                                                Chart(rowIndex, colIndex).HideSmallPercentage = CInt(Val(child.InnerText))
                                            Case StringTable.GetString(48438)
                                                Chart(rowIndex, colIndex).YMin = Val(child.InnerText)
                                            ' Series colours are assigned by position, so the
                                            ' first colour child goes to series 0, the next to
                                            ' series 1, and so on.
                                            Case StringTable.GetString(48450)
                                                index = 0
                                                For Each grandChild As XmlNode In child.ChildNodes
                                                    Chart(rowIndex, colIndex).SetSeriesColor(index, ReadColorFromXml(CType(grandChild, XmlElement)))
                                                    index = index + 1
                                                    progressCount = progressCount + 1
                                                    RaisePercentComplete(StringTable.GetString(48478), CInt(100 * progressCount / totalNodes))
                                                Next
                                        End Select
                                        progressCount = progressCount + 1
                                        RaisePercentComplete(StringTable.GetString(48504), CInt(100 * progressCount / totalNodes))
                                    Next
                                End If
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(48530), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Images section. Each item with a key is decoded from Base64, written to a
                    ' temporary file, and added to _imageList under that key. Items without a key
                    ' are skipped.
                    Case StringTable.GetString(48556)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            ' Key, format and length are reset for each item, so attributes never
                            ' carry over from one image to the next.
                            key = ""
                            isBinary = False
                            byteCount = 0
                            For Each attr As XmlNode In item.Attributes
                                Select Case LCase$(attr.Name)
                                    Case StringTable.GetString(48572)
                                        key = attr.InnerText
                                    Case StringTable.GetString(48582)
                                        isBinary = (LCase$(attr.InnerText) = StringTable.GetString(48604))
                                    Case StringTable.GetString(48616)
                                        byteCount = CInt(Val(attr.InnerText))
                                End Select
                            Next
                            If Len(key) > 0 Then
                                ' Binary images are split across child nodes, and each child holds
                                ' one Base64 chunk. The chunks are written one after another into
                                ' a single temporary file.
                                If isBinary Then
                                    tempFile = ""
                                    fileNumber = 0
                                    Try
                                        tempFile = System.IO.Path.GetTempFileName()
                                        fileNumber = FreeFile()
                                        FileOpen(fileNumber, tempFile, OpenMode.Binary, OpenAccess.Write)
                                        For index = 0 To item.ChildNodes.Count - 1
                                            ReDim buffer(0)
                                            buffer = Convert.FromBase64String(item.ChildNodes(index).InnerText)
                                            ' Every chunk except the last is resized to exactly
                                            ' ChunkSize bytes: it is cut if longer and padded with
                                            ' zeros if shorter. The last chunk is cut to what
                                            ' remains of byteCount. For example, with ChunkSize
                                            ' 1000 and byteCount 2500, the third chunk (index 2)
                                            ' keeps 2500 - 2000 = 500 bytes.
                                            If index = item.ChildNodes.Count - 1 Then
                                                ' If byteCount is 0 or no larger than the bytes
                                                ' already written, the last chunk keeps its decoded
                                                ' length.
                                                If byteCount > ChunkSize * index Then
                                                    ReDim Preserve buffer(byteCount - ChunkSize * index - 1)
                                                End If
                                            Else
                                                ReDim Preserve buffer(ChunkSize - 1)
                                            End If
                                            FilePut(fileNumber, buffer)
                                        Next
                                        ' The file is closed and fileNumber set to 0 before the
                                        ' Add, so the error handler does not try to close it a
                                        ' second time.
                                        FileClose(fileNumber)
                                        fileNumber = 0
                                        _imageList.Add(tempFile, key)
                                        ' The temporary file is deleted right after the Add call,
                                        ' so the image list only has the path while that call
                                        ' runs.
                                        Kill(tempFile)
                                    Catch ex As Exception
                                        If fileNumber > 0 Then
                                            FileClose(fileNumber)
                                        End If
                                        If Len(tempFile) > 0 Then
                                            System.IO.File.Delete(tempFile)
                                        End If
                                    End Try
                                Else
                                    ' Non-binary images are a single Base64 text. Decoding or file
                                    ' errors are swallowed, so the image is simply not added.
                                    Try
                                        ReDim buffer(0)
                                        buffer = Convert.FromBase64String(item.InnerText)
                                        ' A positive byteCount resizes the decoded bytes to
                                        ' exactly that length, cutting extra bytes or padding with
                                        ' zeros.
                                        If byteCount > 0 Then
                                            ReDim Preserve buffer(byteCount - 1)
                                        End If
                                        ' Only buffers with at least two bytes (UBound above 0)
                                        ' are written and added. An empty or single-byte result is
                                        ' ignored.
                                        If UBound(buffer) > 0 Then
                                            tempFile = System.IO.Path.GetTempFileName()
                                            fileNumber = FreeFile()
                                            FileOpen(fileNumber, tempFile, OpenMode.Binary, OpenAccess.Write)
                                            FilePut(fileNumber, buffer)
                                            FileClose(fileNumber)
                                            _imageList.Add(tempFile, key)
                                            Kill(tempFile)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(48636), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Combo editor section. Each item's attributes select a column and set list
                    ' options, and its children become the list entries of that column's editor.
                    Case StringTable.GetString(48662)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            colIndex = -1
                            ' The column attribute must come first among the item's attributes.
                            ' Until it is read, colIndex is -1 and the range-checked options that
                            ' follow are skipped.
                            For Each attr As XmlNode In item.Attributes
                                Select Case LCase$(attr.Name)
                                    Case StringTable.GetString(48686)
                                        colIndex = CInt(Val(attr.InnerText))
                                        ' Columns 1 to _layout.MaxRow are accepted.
                                        ' EnsureComboEditor runs before any option, so
                                        ' FindComboEditor can return an editor for that column.
                                        If colIndex > 0 AndAlso colIndex <= _layout.MaxRow Then
                                            EnsureComboEditor(colIndex)
                                        End If
                                    Case StringTable.GetString(48696), StringTable.GetString(48734)
                                        If colIndex > 0 AndAlso colIndex <= _layout.MaxRow Then
                                            editor = FindComboEditor(colIndex)
                                            editor.DropdownListWidth = CInt(Val(attr.InnerText))
                                        End If
                                    Case StringTable.GetString(48756)
                                        If colIndex > 0 AndAlso colIndex <= _layout.MaxRow Then
                                            editor = FindComboEditor(colIndex)
                                            editor.ListRows = CInt(Val(attr.InnerText))
                                        End If
                                    Case StringTable.GetString(48776)
                                        editor = FindComboEditor(colIndex)
                                        editor.AutoComplete = (LCase$(attr.InnerText) = StringTable.GetString(48804))
                                    Case StringTable.GetString(48816)
                                        editor = FindComboEditor(colIndex)
                                        editor.Locked = (LCase$(attr.InnerText) = StringTable.GetString(48832))
                                    Case StringTable.GetString(48844)
                                        editor = FindComboEditor(colIndex)
                                        editor.Sorted = (LCase$(attr.InnerText) = StringTable.GetString(48860))
                                    Case StringTable.GetString(48872)
                                        ' Only the matching text selects binary search; any other
                                        ' text, including empty, selects linear search.
                                        If colIndex > 0 AndAlso colIndex <= _layout.MaxRow Then
                                            editor = FindComboEditor(colIndex)
                                            If LCase$(attr.InnerText) = StringTable.GetString(48896) Then
                                                editor.SearchMode = SearchModeEnum.BinarySearch
                                            Else
                                                editor.SearchMode = SearchModeEnum.LinearSearch
                                            End If
                                        End If
                                End Select
                            Next
                            ' Every child's text is appended to the editor's item list in document
                            ' order. Items already in the list are not removed here.
                            If colIndex > 0 AndAlso colIndex <= _layout.MaxRow Then
                                For Each child As XmlNode In item.ChildNodes
                                    editor = FindComboEditor(colIndex)
                                    editor.GetItems().Add(child.InnerText)
                                    progressCount = progressCount + 1
                                    RaisePercentComplete(StringTable.GetString(48912), CInt(100 * progressCount / totalNodes))
                                Next
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(48938), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Merge section. It collects the valid ranges into _mergedRanges, then
                    ' rewrites the handle grid so that only each range's top-left cell keeps data.
                    Case StringTable.GetString(48964)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        index = 0
                        For Each item As XmlNode In section.ChildNodes
                            ' The range is reset to zeros for each item, so missing attributes
                            ' read as 0 rather than keeping the previous item's edges.
                            SetRange(mergeRange, 0, 0, 0, 0)
                            For Each attr As XmlNode In item.Attributes
                                Select Case LCase$(attr.Name)
                                    Case StringTable.GetString(48988)
                                        mergeRange.MinCol = CInt(Val(attr.InnerText))
                                    Case StringTable.GetString(49000)
                                        mergeRange.MinRow = CInt(Val(attr.InnerText))
                                    Case StringTable.GetString(49012)
                                        mergeRange.EndColumn = CInt(Val(attr.InnerText))
                                    Case StringTable.GetString(49024)
                                        mergeRange.EndRow = CInt(Val(attr.InnerText))
                                End Select
                            Next
                            ' A range is kept only if it covers more than one cell and all four
                            ' edges fall inside the handle grid. Columns are checked against the
                            ' second dimension and rows against the first. For example,
                            ' (0,0)-(0,0) is dropped.
                            If (mergeRange.MinCol < mergeRange.EndColumn OrElse mergeRange.MinRow < mergeRange.EndRow) _
                            AndAlso mergeRange.MinCol >= 0 AndAlso mergeRange.MinCol <= UBound(_cellHandles, 2) _
                            AndAlso mergeRange.EndColumn >= 0 AndAlso mergeRange.EndColumn <= UBound(_cellHandles, 2) _
                            AndAlso mergeRange.MinRow >= 0 AndAlso mergeRange.MinRow <= UBound(_cellHandles, 1) _
                            AndAlso mergeRange.EndRow >= 0 AndAlso mergeRange.EndRow <= UBound(_cellHandles, 1) Then
                                ' Accepted ranges are appended in document order, so index counts
                                ' accepted items, not all items.
                                ReDim Preserve _mergedRanges(index)
                                _mergedRanges(index) = mergeRange
                                index = index + 1
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(49036), CInt(100 * progressCount / totalNodes))
                        Next
                        DoInitSinglCellMerge()
                        For index = 0 To UBound(_mergedRanges)
                            ' The top-left cell is loaded, given flag 128, and stored again. It is
                            ' the one cell of the range that keeps its content.
                            LoadCellData(_mergedRanges(index).MinCol, _mergedRanges(index).MinRow, cell, False, True)
                            cell.Flags = CByte(cell.Flags Or 128)
                            StoreCell(cell, False)
                            ' Cells to the right of the anchor in its top row are freed if they
                            ' hold a positive handle, then marked -2. For the range (1,1)-(3,2),
                            ' cells (1,2) and (1,3) get -2.
                            For mergeColIndex = _mergedRanges(index).MinCol + 1 To _mergedRanges(index).EndColumn
                                If _cellHandles(_mergedRanges(index).MinRow, mergeColIndex).ToInt64() > 0 Then
                                    _cellHandles(_mergedRanges(index).MinRow, mergeColIndex) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(_mergedRanges(index).MinRow, mergeColIndex))
                                End If
                                _cellHandles(_mergedRanges(index).MinRow, mergeColIndex) = New IntPtr(-2)
                            Next
                            ' Cells below the anchor in its left column are freed the same way and
                            ' marked -3. In the (1,1)-(3,2) example, cell (2,1) gets -3.
                            For mergeRowIndex = _mergedRanges(index).MinRow + 1 To _mergedRanges(index).EndRow
                                If _cellHandles(mergeRowIndex, _mergedRanges(index).MinCol).ToInt64() > 0 Then
                                    _cellHandles(mergeRowIndex, _mergedRanges(index).MinCol) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(mergeRowIndex, _mergedRanges(index).MinCol))
                                End If
                                _cellHandles(mergeRowIndex, _mergedRanges(index).MinCol) = New IntPtr(-3)
                            Next
                            ' Every other cell in the range is freed and marked -1. In the
                            ' (1,1)-(3,2) example, cells (2,2) and (2,3) get -1. These markers are
                            ' not positive, so they are never freed again by the checks above.
                            For mergeColIndex = _mergedRanges(index).MinCol + 1 To _mergedRanges(index).EndColumn
                                For mergeRowIndex = _mergedRanges(index).MinRow + 1 To _mergedRanges(index).EndRow
                                    If _cellHandles(mergeRowIndex, mergeColIndex).ToInt64() > 0 Then
                                        _cellHandles(mergeRowIndex, mergeColIndex) = Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(mergeRowIndex, mergeColIndex))
                                    End If
                                    _cellHandles(mergeRowIndex, mergeColIndex) = New IntPtr(-1)
                                Next
                            Next
                        Next
                    ' Horizontal page breaks section. Each item's text is a row index, accepted
                    ' from 0 to _layout.MaxColumn and added to HPageBreaks.
                    Case StringTable.GetString(49062)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            rowIndex = CInt(Val(item.InnerText))
                            If rowIndex >= 0 AndAlso rowIndex <= _layout.MaxColumn Then
                                Me.HPageBreaks.Add(rowIndex)
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(49088), CInt(100 * progressCount / totalNodes))
                        Next
                    ' Vertical page breaks section. Each item's text is a column index, accepted
                    ' from 0 to _layout.MaxRow and added to VPageBreaks.
                    Case StringTable.GetString(49114)
                        If Not sizeInitialized Then
                            Return False
                        End If
                        For Each item As XmlNode In section.ChildNodes
                            colIndex = CInt(Val(item.InnerText))
                            If colIndex >= 0 AndAlso colIndex <= _layout.MaxRow Then
                                Me.VPageBreaks.Add(colIndex)
                            End If
                            progressCount = progressCount + 1
                            RaisePercentComplete(StringTable.GetString(49140), CInt(100 * progressCount / totalNodes))
                        Next
                End Select
                ' Each top-level section, recognized or not, adds one to progress after its own
                ' children have been counted.
                progressCount = progressCount + 1
                RaisePercentComplete(StringTable.GetString(49166), CInt(100 * progressCount / totalNodes))
            Next
            ' Progress is forced to exactly 100 at the end, whatever the running ratio reached,
            ' before the method reports success.
            RaisePercentComplete(StringTable.GetString(49192), 100)
            Return True
        End Function
    End Class
End Namespace
