Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl

#Region "Private Methods Section"

    ''' <summary>
    ''' Reads a grid file written in the grid's own binary format and rebuilds the sheet from it. It
    ''' returns True only after every section has been read. Reads are positional: each FileGet must
    ''' match the order and size the writer used. If a version test is wrong by one number, every
    ''' read after it is shifted.
    ''' </summary>
    Private Function LoadFromFile(ByVal path As String) As Boolean
        Dim i, ReportTitleNum As Integer
        Dim legacyColumns As LegacyCellV1()
        Dim tmpString, tmp As String
        Dim chartItem As Chart
        Dim comboRecord As ComboSpec
        Dim Objs As Object
        Dim tmpInt, tmpInt2 As Integer
        Dim chartRecord As ChartSpec
        Dim Col, Row, ChNum, Count, tmpLong, VersionNum, j, k, h As Integer
        Dim tmpBool, tmpBool2 As Boolean
        Dim Buffer As Byte()
        Dim displayAxesLabels, TmpHorizontalAlignment As Byte
        Dim fn As Font
        Dim tmpColor As System.Drawing.Color
        Dim HeaderFont, paperName As String

        Dim yMin As Double
        Dim tempFileNumber As Integer
        Dim blockPtr As IntPtr
        Dim FileDescriptor, seriesKey As Integer
        Dim dataLength As Integer
        Dim zoomx, zoomy As Single
        Dim barcodeType As Byte
        Dim combo As SelraVex.Controls.ComboEditor
        Dim alignTo, headerLineStyle, footerLineStyle As Int16
        Dim fontIndex, styleIndex, commentLength, formulaLength, tagLength As Int16
        Dim tmpBool1, autoComplete, comboLocked, hideDecimalAxisLabel, listSorted, displayCategoryName As Boolean
        Dim hideSmallPercentage, tmpInt7, FirstPage As Integer
        Dim cell As CellInfo
        Dim mergeCount As Integer

        'Early version constants
        Const GW97 As Integer = 100 'Version 1
        Const GW202 As Integer = 120 'Version 2
        Const GW2_2 As Integer = 142
        Const GW2_31 As Integer = 150
        Const GW2_35 As Integer = 151
        Const GW2_310 As Integer = 160
        Const GW2_312 As Integer = 166
        Const GW2_315 As Integer = 171
        Const GW2_317 As Integer = 177
        Const GW2_319 As Integer = 179

        tmp = ""

        ' Dir$ gives an empty string when nothing matches the path, so a missing file returns
        ' False before any handle is opened.
        If Len(Dir$(path)) = 0 Then
            Return False
        End If
        ' The file is opened read-only and shared. Seek to 1 puts the reader at the first byte,
        ' since VB file positions are 1-based. The first Integer, four bytes, is the format
        ' version.
        FileDescriptor = FreeFile()
        FileOpen(FileDescriptor, path, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        Seek(FileDescriptor, 1)
        FileGet(FileDescriptor, VersionNum)

        ' Accepted versions form four bands: 100 to 179, 2000 to 2930, 3000 to 3490, and 4000 up
        ' to CurrentFileVersion. For example, 2950 and 3600 are rejected and 3100 is accepted. Any
        ' other value closes the file and records ErrorMessages(9) in lastMessage.
        If VersionNum < GW97 OrElse (VersionNum > GW2_319 AndAlso VersionNum < 2000) OrElse (VersionNum > 2930 AndAlso VersionNum < 3000) OrElse (VersionNum > 3490 AndAlso VersionNum < 4000) OrElse VersionNum > CurrentFileVersion Then
            'Invalid version information.
            FileClose(FileDescriptor)

            If UseMsgBox Then
                MsgBox(Rendering.GridHelpers.ErrorMessages(9), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, Rendering.GridHelpers.PrintStrings(2))
            End If

            lastMessage = Rendering.GridHelpers.ErrorMessages(9)
            Return False
        End If

        ' The file is one of the grid's own: the sheet is emptied before it is read in.
        NewFile()
        ' _layout is read as one structure. Its counts and bounds size everything read later:
        ' MaxRow, MaxColumn, MergedRangeCount, ChartCount, PictureCount, LastStyleIndex,
        ' LastFontIndex and CellRecordCount.
        FileGet(FileDescriptor, _layout)

        If VersionNum >= GW2_2 Then
            FileGet(FileDescriptor, FrozenRowCount)
            FileGet(FileDescriptor, FrozenColumnCount)
        End If
        ' The 2xxx, 3xxx and 4xxx bands each gained the same field at a different version, so each
        ' test checks all three bands. For example, _fixedCount is present from 2560, 3012 or 4003
        ' onward.
        If (VersionNum >= 2560 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3012 AndAlso VersionNum < 4000) OrElse VersionNum >= 4003 Then
            FileGet(FileDescriptor, _fixedCount)
        End If

        If VersionNum >= GW2_31 Then
            FileGet(FileDescriptor, _rowNumberOffset)
        End If
        If VersionNum >= 104 Then
            FileGet(FileDescriptor, _drawsSecondPass)
            FileGet(FileDescriptor, _drawOption)
        End If
        If VersionNum >= 107 Then
            FileGet(FileDescriptor, _isMultiSelect)
        End If
        If VersionNum >= 123 Then
            FileGet(FileDescriptor, _selectionMode)
            FileGet(FileDescriptor, _selectionOption)
        End If
        If VersionNum >= GW2_35 Then
            FileGet(FileDescriptor, tmpBool)
            Me.printSettings.BlackAndWhite = tmpBool
        End If
        If (VersionNum >= 2570 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3013 AndAlso VersionNum < 4000) OrElse VersionNum >= 4005 Then
            FileGet(FileDescriptor, tmpBool2)
            Me.printSettings.PrintCellBorders = tmpBool2
        End If
        If (VersionNum >= 2580 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3014 AndAlso VersionNum < 4000) OrElse VersionNum >= 4006 Then
            FileGet(FileDescriptor, tmpBool1)
            Me.printSettings.MirrorMargins = tmpBool1
        End If

        If VersionNum >= 152 Then
            FileGet(FileDescriptor, _scrollOption)
        End If
        If VersionNum >= 154 Then
            FileGet(FileDescriptor, _boldFixedCell)
        End If
        If VersionNum >= 155 Then
            FileGet(FileDescriptor, _displayOption)
        End If
        If VersionNum >= GW2_310 Then
            FileGet(FileDescriptor, _gridOption)
        End If
        If VersionNum >= 161 Then
            FileGet(FileDescriptor, _gridOption2)
        End If

        ' Fields added in the 1xx series are also present in the 2xxx band only from the given
        ' later number. For example, the zoom appears from 166 up to 1999 and again from 2130.
        If (VersionNum >= GW2_312 AndAlso VersionNum < 2000) OrElse VersionNum >= 2130 Then
            FileGet(FileDescriptor, tmpInt7)
            Me.printSettings.Zoom = tmpInt7
        End If

        If (VersionNum >= GW2_317 AndAlso VersionNum < 2000) OrElse VersionNum >= 2227 Then
            FileGet(FileDescriptor, FirstPage)
            Me.printSettings.FirstPageNumber = FirstPage
        End If

        If (VersionNum >= GW2_315 AndAlso VersionNum < 2000) OrElse VersionNum >= 2210 Then
            FileGet(FileDescriptor, _editOption)
        End If

        If (VersionNum >= GW2_319 AndAlso VersionNum < 2000) OrElse VersionNum >= 2229 Then
            FileGet(FileDescriptor, _tooltipsEnabled)
        End If

        If (VersionNum >= 2840 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3390 AndAlso VersionNum < 4000) OrElse VersionNum >= 4310 Then
            FileGet(FileDescriptor, _extraOption)
        End If

        If VersionNum >= 2000 Then
            FileGet(FileDescriptor, _sheetOption)
        End If

        If (VersionNum >= 2630 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3190 AndAlso VersionNum < 4000) OrElse VersionNum >= 4100 Then
            FileGet(FileDescriptor, _displayDateMask)
        End If

        If (VersionNum >= 2640 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3200 AndAlso VersionNum < 4000) OrElse VersionNum >= 4110 Then
            FileGet(FileDescriptor, _headerOption1)
            FileGet(FileDescriptor, _headerOption2)
        End If

        If (VersionNum >= 2680 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3240 AndAlso VersionNum < 4000) OrElse VersionNum >= 4150 Then
            FileGet(FileDescriptor, headerLineStyle)
            FileGet(FileDescriptor, footerLineStyle)
        End If

        If (VersionNum >= 2681 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3241 AndAlso VersionNum < 4000) OrElse VersionNum >= 4151 Then
            FileGet(FileDescriptor, _maxTooltipWidth)
        End If

        If (VersionNum >= 2710 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3270 AndAlso VersionNum < 4000) OrElse VersionNum >= 4180 Then
            FileGet(FileDescriptor, _boolOption)
        End If

        If (VersionNum >= 2730 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3290 AndAlso VersionNum < 4000) OrElse VersionNum >= 4200 Then
            FileGet(FileDescriptor, _timeFormatCode)
        End If

        If (VersionNum >= 2910 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3470 AndAlso VersionNum < 4000) OrElse VersionNum >= 4380 Then
            FileGet(FileDescriptor, _newOption1)
        End If

        If (VersionNum >= 2930 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3490 AndAlso VersionNum < 4000) OrElse VersionNum >= CurrentFileVersion Then
            FileGet(FileDescriptor, _newOption2)
        End If

        ' Versions from 110 on store the horizontal and vertical pixels per inch at save time.
        ' Dividing the current screen values by them gives the scale applied to widths, heights
        ' and title heights below. For example, a file saved at 96 and opened at 120 gives 1.25.
        ' Col and ChNum are reused later as loop counters and chart counts.
        If VersionNum >= 110 Then
            FileGet(FileDescriptor, Col)
            FileGet(FileDescriptor, ChNum)
            zoomx = Rendering.GridHelpers.PixelsPerInchX / Col
            zoomy = Rendering.GridHelpers.PixelsPerInchY / ChNum
        Else
            zoomx = 1
            zoomy = 1
        End If

        _layout.RowHeightFactor *= zoomy

        ' Print settings are copied from the layout just read. The header and footer line styles
        ' are the only ones taken from separately read fields, and they stay 0 for older versions.
        With Me.printSettings
            .LeftMargin = _layout.LeftMarginValue
            .RightMargin = _layout.RightMarginValue
            .TopMargin = _layout.TopMarginValue
            .BottomMargin = _layout.BottomMarginValue
            .HeaderMargin = _layout.HeaderMarginValue
            .FooterMargin = _layout.FooterMarginValue
            .Landscape = _layout.LandscapeValue
            .PrintFixedRow = _layout.PrintFixedRowValue
            .PrintFixedColumn = _layout.PrintFixedColumnValue
            .PrintGridLines = _layout.PrintGridLinesValue
            .CenterHorizontally = _layout.CenterHorizontallyValue
            .CenterVertically = _layout.CenterVerticallyValue
            .PrintTitleRows = _layout.PrintTitleRowsValue
            .PrintTitleColumns = _layout.PrintTitleColumnsValue
            .PrintBottomTitleRows = _layout.PrintBottomTitleRowsValue
            .PrintRows = _layout.PrintRowsValue
            .PrintColumns = _layout.PrintColumnsValue
            .ThinBorderLineWidth = _layout.ThinBorderLineWidthValue
            .ThickBorderLineWidth = _layout.ThickBorderLineWidthValue
            .HeaderLineStyle = headerLineStyle
            .FooterLineStyle = footerLineStyle
        End With

        ' Colours are read in a fixed order, one ColorRecord each through ReadColorFromFile. Newer
        ' versions append more colours after the first eleven, so they must be read last.
        _appearance.BackColor = ReadColorFromFile(FileDescriptor)
        _appearance.BackColorAlternate = ReadColorFromFile(FileDescriptor)
        _appearance.EditorBackColor = ReadColorFromFile(FileDescriptor)
        _appearance.BackColorBkg = ReadColorFromFile(FileDescriptor)
        _appearance.CommentColor = ReadColorFromFile(FileDescriptor)
        _appearance.FixedBackColor = ReadColorFromFile(FileDescriptor)
        _appearance.ScrollBarColor = ReadColorFromFile(FileDescriptor)
        _appearance.SelectionBorderColor = ReadColorFromFile(FileDescriptor)
        _appearance.ForeColor = ReadColorFromFile(FileDescriptor)
        _appearance.FixedForeColor = ReadColorFromFile(FileDescriptor)
        _appearance.GridColor = ReadColorFromFile(FileDescriptor)

        If VersionNum >= 140 Then
            _appearance.CommentIndicatorColor = ReadColorFromFile(FileDescriptor)
            _appearance.BorderColor = ReadColorFromFile(FileDescriptor)
        End If

        If (VersionNum >= 2681 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3241 AndAlso VersionNum < 4000) OrElse VersionNum >= 4151 Then
            _appearance.CellBorderColor = ReadColorFromFile(FileDescriptor)
            _appearance.EditorForeColor = ReadColorFromFile(FileDescriptor)
            _appearance.DisabledForeColor = ReadColorFromFile(FileDescriptor)
        End If

        If (VersionNum >= 2710 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3270 AndAlso VersionNum < 4000) OrElse VersionNum >= 4180 Then
            _appearance.Color17 = ReadColorFromFile(FileDescriptor)
        End If

        ' Each page-break list is a count followed by that many Integers. A count of 0 or less
        ' skips the loop, and the values are appended to the existing lists.
        FileGet(FileDescriptor, tmpLong)
        For Col = 1 To tmpLong
            FileGet(FileDescriptor, Count)
            _hPageBreaks.Add(Count)
        Next Col

        FileGet(FileDescriptor, tmpLong)
        For Col = 1 To tmpLong
            FileGet(FileDescriptor, tmpInt)
            _vPageBreaks.Add(tmpInt)
        Next Col

        ' Sheet names are stored as one string joined by line feeds. An empty string leaves
        ' sheetNames as it was. Otherwise the array gets one element per piece, so "A" & Chr(10) &
        ' "B" gives two names.
        tmpString = ReadString(FileDescriptor)

        If Len(tmpString) > 0 Then
            Objs = Split(tmpString, Chr(10), -1)

            ReDim sheetNames(UBound(Objs))

            For Col = 0 To UBound(Objs)
                sheetNames(Col) = CStr(Objs(Col))
            Next Col
        End If

        ' _rowInfos gets MaxColumn + 1 entries, indexes 0 to MaxColumn, to match the records in
        ' the file. Only positive heights are scaled, so a zero or negative height keeps its
        ' value.
        ReDim _rowInfos(_layout.MaxColumn)
        FileGet(FileDescriptor, _rowInfos)

        For j = 0 To _layout.MaxColumn
            If _rowInfos(j).RowHeight > 0 Then _rowInfos(j).RowHeight *= zoomy
        Next

        ReDim _columnInfos(_layout.MaxRow)

        ' Newer files store the current column record directly. Older ones store LegacyCellV1
        ' records, which are copied field by field: Option0 becomes 0 and Kind becomes Kind2. A
        ' positive Width is scaled and rounded, so 64 at a zoom of 1.25 becomes 80.
        If (VersionNum >= 2640 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3200 AndAlso VersionNum < 4000) OrElse VersionNum >= 4110 Then
            FileGet(FileDescriptor, _columnInfos)
            For j = 0 To _layout.MaxRow
                If _columnInfos(j).CellWidth > 0 Then _columnInfos(j).CellWidth *= zoomx
            Next
        Else
            ReDim legacyColumns(_layout.MaxRow)
            FileGet(FileDescriptor, legacyColumns)
            For j = 0 To _layout.MaxRow
                _columnInfos(j).Option0 = 0
                _columnInfos(j).Option1 = legacyColumns(j).Option1
                _columnInfos(j).Option2 = legacyColumns(j).Option2
                _columnInfos(j).Option3 = legacyColumns(j).Option3
                _columnInfos(j).Kind2 = legacyColumns(j).Kind
                If legacyColumns(j).Width > 0 Then _columnInfos(j).CellWidth = CInt(legacyColumns(j).Width * zoomx)
                _columnInfos(j).Option4 = legacyColumns(j).Option4
                _columnInfos(j).Option5 = legacyColumns(j).Option5
                _columnInfos(j).Option6 = legacyColumns(j).Option6
                _columnInfos(j).Option7 = legacyColumns(j).Option7
            Next

            legacyColumns = Nothing
        End If
        ' MergedRangeCount + 1 ranges are read, but only ranges covering more than one cell are
        ' kept. _mergedRanges grows by one for each kept range, so a single-cell entry leaves no
        ' trace.
        Dim ranges As CellRange()
        ReDim ranges(_layout.MergedRangeCount)
        FileGet(FileDescriptor, ranges)
        mergeCount = 0
        For j = 0 To _layout.MergedRangeCount
            If ranges(j).MinCol <> ranges(j).EndColumn OrElse ranges(j).MinRow <> ranges(j).EndRow Then
                ReDim Preserve _mergedRanges(mergeCount)
                _mergedRanges(mergeCount) = ranges(j)
                mergeCount = mergeCount + 1
            End If
        Next

        DoInitSinglCellMerge()

        ' The handle array is reallocated, so every handle starts at zero. The first index runs to
        ' MaxRow and the second to MaxColumn, and the cell records below are checked against the
        ' same bounds.
        ReDim _cellHandles(_layout.MaxRow, _layout.MaxColumn)
        ' Each merged range marks its covered cells with negative handles, leaving the anchor at
        ' (MinRow, MinCol) for a cell record to fill. For MinRow 2, EndRow 3, MinCol 5 and
        ' EndColumn 6, cell (2,6) becomes -2, (3,5) becomes -3 and (3,6) becomes -1. LoadCellData
        ' treats any handle at or below zero as having no block.
        For j = 0 To UBound(_mergedRanges)
            For k = _mergedRanges(j).MinCol + 1 To _mergedRanges(j).EndColumn
                _cellHandles(_mergedRanges(j).MinRow, k) = -2
            Next

            For k = _mergedRanges(j).MinRow + 1 To _mergedRanges(j).EndRow
                _cellHandles(k, _mergedRanges(j).MinCol) = -3
            Next

            For h = _mergedRanges(j).MinCol + 1 To _mergedRanges(j).EndColumn
                For k = _mergedRanges(j).MinRow + 1 To _mergedRanges(j).EndRow
                    _cellHandles(k, h) = -1
                Next k
            Next h
        Next j

        ' The saved chart count is kept in ChNum, and the layout field is set to 0 before the
        ' charts are added again. The loop near the end reads _layout.ChartCount after AddChart
        ' has run for each record.
        ChNum = _layout.ChartCount
        _layout.ChartCount = 0

        For i = 1 To ChNum
            FileGet(FileDescriptor, chartRecord)

            If VersionNum >= 153 Then
                FileGet(FileDescriptor, hideDecimalAxisLabel)
            End If

            ' When a field is absent from an older file, it gets a fixed default: 3 for axis
            ' labels, -1 for hiding small percentages, 0 for YMin and False for the category name.
            If (VersionNum >= 2720 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3280 AndAlso VersionNum < 4000) OrElse VersionNum >= 4190 Then
                FileGet(FileDescriptor, displayAxesLabels)
            Else
                displayAxesLabels = 3
            End If

            If (VersionNum >= 2630 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3190 AndAlso VersionNum < 4000) OrElse VersionNum >= 4100 Then
                FileGet(FileDescriptor, hideSmallPercentage)
            Else
                hideSmallPercentage = -1
            End If

            If (VersionNum >= 2720 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3280 AndAlso VersionNum < 4000) OrElse VersionNum >= 4190 Then
                FileGet(FileDescriptor, yMin)
            Else
                yMin = 0
            End If

            If (VersionNum >= 2800 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3360 AndAlso VersionNum < 4000) OrElse VersionNum >= 4270 Then
                FileGet(FileDescriptor, displayCategoryName)
            Else
                displayCategoryName = False
            End If

            ' A chart is created at its anchor cell and then fetched back to be configured. Its
            ' three colours follow the record in the file, so they are read here, before the
            ' series colours.
            AddChart(chartRecord.ChartRow, chartRecord.ChartColumn)
            chartItem = Chart(chartRecord.ChartRow, chartRecord.ChartColumn)
            chartItem.SetDataSource(chartRecord.DataFirstRow, chartRecord.DataFirstCol, chartRecord.DataLastRow, chartRecord.DataLastCol)
            chartItem.AxesColor = ReadColorFromFile(FileDescriptor)
            chartItem.GridLinesColor = ReadColorFromFile(FileDescriptor)
            chartItem.WallColor = ReadColorFromFile(FileDescriptor)
            chartItem.DisplayAxes = chartRecord.DisplayAxes
            chartItem.DisplayAxesLabels = displayAxesLabels
            chartItem.DisplayGridLines = chartRecord.DisplayGridLines
            chartItem.DisplayLegend = chartRecord.DisplayLegend
            chartItem.DisplayDataLabels = chartRecord.DisplayDataLabels
            chartItem.DisplayCategoryName = displayCategoryName
            chartItem.HideDecimalAxisLabel = hideDecimalAxisLabel
            chartItem.ScaleFont = chartRecord.ScaleFont
            chartItem.ChartType = chartRecord.ChartType
            chartItem.PlotBy = chartRecord.PlotBy
            chartItem.LineWidth = chartRecord.LineWidth
            chartItem.XAxisLabelAngle = chartRecord.XAxisLabelAngle
            chartItem.HideSmallPercentage = hideSmallPercentage
            chartItem.YMin = yMin
            ' Series colours are stored as SeriesColorCount pairs, each an Integer key followed by
            ' a colour.
            For j = 0 To chartRecord.SeriesColorCount - 1
                FileGet(FileDescriptor, seriesKey)
                chartItem.SetSeriesColor(seriesKey, ReadColorFromFile(FileDescriptor))
            Next j
            chartItem = Nothing
        Next i

        ' Each picture is a name, a byte length and the raw image bytes. The bytes are copied to a
        ' temporary file, the image list loads it under the name, and the file is then deleted.
        For i = 1 To _layout.PictureCount
            tmpString = ReadString(FileDescriptor)

            FileGet(FileDescriptor, dataLength)
            If dataLength > 0 Then
                tmp = System.IO.Path.GetTempFileName()
                tempFileNumber = FreeFile()

                FileOpen(tempFileNumber, tmp, OpenMode.Binary, OpenAccess.Write)

                ' The copy runs in whole 10240-byte blocks and then the rest. For 25000 bytes the
                ' rest is 4520 and there are two blocks, so 10240 + 10240 + 4520 bytes are read.
                ' Each FileGet of a byte array reads exactly its length.
                tmpInt = dataLength Mod 10240
                tmpInt2 = (dataLength - tmpInt) / 10240

                If tmpInt2 > 0 Then
                    ReDim Buffer(10240 - 1)
                    For j = 1 To tmpInt2
                        FileGet(FileDescriptor, Buffer)
                        FilePut(tempFileNumber, Buffer)

                    Next
                End If

                If tmpInt > 0 Then
                    ReDim Buffer(tmpInt - 1)
                    FileGet(FileDescriptor, Buffer)
                    FilePut(tempFileNumber, Buffer)
                End If
                Buffer = Nothing
                FileClose(tempFileNumber)
            End If
            _imageList.Add(tmp, tmpString)
            Kill(tmp)
        Next i

        ' LastStyleIndex + 1 styles are read, each four box values and then two colours.
        ' LoadCellData and UpdateSelectionRectangle later index this table by a cell's StyleIndex.
        ReDim _styleTable(_layout.LastStyleIndex)
        For i = 0 To _layout.LastStyleIndex
            FileGet(FileDescriptor, _styleTable(i).BoxLeft)
            FileGet(FileDescriptor, _styleTable(i).BoxTop)
            FileGet(FileDescriptor, _styleTable(i).BoxRight)
            FileGet(FileDescriptor, _styleTable(i).BoxBottom)
            _styleTable(i).BoxForeColor = ReadColorFromFile(FileDescriptor)
            _styleTable(i).BoxBackColor = ReadColorFromFile(FileDescriptor)
        Next

        ' Each font entry is a size, a style-bit field, a flags field and then the name string, in
        ' that order.
        ReDim _fontTable(_layout.LastFontIndex)
        For i = 0 To _layout.LastFontIndex
            FileGet(FileDescriptor, _fontTable(i).FontSize)
            FileGet(FileDescriptor, _fontTable(i).FontStyleBits)
            FileGet(FileDescriptor, _fontTable(i).ComboFlags)
            _fontTable(i).FontName = ReadString(FileDescriptor)
        Next
        printSettings.DocumentName = ReadString(FileDescriptor)
        HeaderFont = ReadString(FileDescriptor)
        printSettings.PrinterName = ""
        paperName = ReadString(FileDescriptor)
        ' A paper size is built only when a name is stored and the layout gives a nonzero kind,
        ' width and height. Otherwise the printer keeps its current paper.
        If Len(paperName) Then
            If _layout.PaperKind <> 0 AndAlso _layout.PaperWidth <> 0 AndAlso _layout.PaperHeight <> 0 Then
                Dim ps As System.Drawing.Printing.PaperSize
                ps = New System.Drawing.Printing.PaperSize
                ps.PaperName = paperName
                ps.RawKind = _layout.PaperKind
                ps.Width = _layout.PaperWidth
                ps.Height = _layout.PaperHeight
                printSettings.PaperSize = ps
            End If
        End If
        printSettings.LeftHeader = ReadString(FileDescriptor)
        printSettings.CenterHeader = ReadString(FileDescriptor)
        printSettings.RightHeader = ReadString(FileDescriptor)
        printSettings.LeftFooter = ReadString(FileDescriptor)
        printSettings.CenterFooter = ReadString(FileDescriptor)
        printSettings.RightFooter = ReadString(FileDescriptor)
        ' Versions 112 to 119 hold one report title and its font in place of the title list that
        ' starts at 120.
        If VersionNum >= 112 AndAlso VersionNum < GW202 Then
            printSettings.ReportTitle = ReadString(FileDescriptor)
        End If
        printSettings.LeftHeaderFont = ReadFont(FileDescriptor)
        printSettings.CenterHeaderFont = ReadFont(FileDescriptor)
        printSettings.RightHeaderFont = ReadFont(FileDescriptor)
        printSettings.LeftFooterFont = ReadFont(FileDescriptor)
        printSettings.CenterFooterFont = ReadFont(FileDescriptor)
        printSettings.RightFooterFont = ReadFont(FileDescriptor)
        If VersionNum >= 112 AndAlso VersionNum < GW202 Then
            printSettings.SetFont(ReadFont(FileDescriptor))
        End If

        ' Each report title is a height, an alignment byte, an AlignTo value (newer versions
        ' only), a flag, the text, a font and a colour. The height is scaled like row heights.
        ' Versions from 121 on add an image key after each title.
        If VersionNum >= GW202 Then
            FileGet(FileDescriptor, ReportTitleNum)

            For i = 1 To ReportTitleNum
                FileGet(FileDescriptor, tmpLong)
                FileGet(FileDescriptor, TmpHorizontalAlignment)

                If (VersionNum >= 2480 AndAlso VersionNum < 3000) OrElse VersionNum >= 3004 Then
                    FileGet(FileDescriptor, alignTo)
                End If

                FileGet(FileDescriptor, tmpBool2)
                tmp = ReadString(FileDescriptor)
                fn = ReadFont(FileDescriptor)
                tmpColor = ReadColorFromFile(FileDescriptor)
                reportTitles.Add(New ReportTitle(tmp, fn, TmpHorizontalAlignment, tmpColor, tmpBool2, tmpLong * zoomy))
                reportTitles.Item(i).AlignTo = alignTo

                If VersionNum >= 121 Then
                    tmpString = ReadString(FileDescriptor)
                    reportTitles.Item(i).ImageKey = tmpString
                End If
            Next
        End If

        ' Only columns 1 to MaxRow whose Kind2 is 1 have a combo record, so the loop must test
        ' Kind2 exactly as the writer did. The combo is hidden and its item list cleared before
        ' the stored items are added.
        For i = 1 To _layout.MaxRow
            If _columnInfos(i).Kind2 = 1 Then
                EnsureComboEditor(i)
                combo = FindComboEditor(i)

                FileGet(FileDescriptor, comboRecord)

                ' The three list flags exist only in newer files. For older files, the values
                ' already held in these locals are applied.
                If (VersionNum >= 2820 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3380 AndAlso VersionNum < 4000) OrElse VersionNum >= 4290 Then
                    FileGet(FileDescriptor, autoComplete)
                    FileGet(FileDescriptor, comboLocked)
                    FileGet(FileDescriptor, listSorted)
                End If

                With combo
                    Me.SuspendLayout()
                    .Visible = False
                    Me.ResumeLayout(False)

                    .ListRows = comboRecord.ListRows
                    .DropdownListWidth = comboRecord.DropdownListWidth
                    .AutoComplete = autoComplete
                    .Locked = comboLocked
                    .Sorted = listSorted

                    .GetItems().Clear()

                End With

                ' Combo items are stored as one string joined by vertical tab characters. An empty
                ' string leaves the list empty.
                tmpString = ReadString(FileDescriptor)
                If Len(tmpString) > 0 Then
                    Objs = Split(tmpString, Chr(11), -1)
                    For j = LBound(Objs) To UBound(Objs)
                        combo.GetItems().Add(CStr(Objs(j)))
                    Next j
                End If

            End If          'Combo Box
        Next i

        barcodeType = 0

        If _layout.CellRecordCount > 0 Then
            ' Each cell record begins with Col, Row, the style and font indexes, and the formula
            ' and comment byte lengths, all as Int16. Newer files also hold a tag length. Older
            ' files have none, and their tag length is taken as 0.
            For i = 1 To _layout.CellRecordCount
                FileGet(FileDescriptor, Col)
                FileGet(FileDescriptor, Row)
                FileGet(FileDescriptor, styleIndex)
                FileGet(FileDescriptor, fontIndex)
                FileGet(FileDescriptor, formulaLength)
                FileGet(FileDescriptor, commentLength)
                If (VersionNum >= 2681 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3241 AndAlso VersionNum < 4000) OrElse VersionNum >= 4151 Then
                    FileGet(FileDescriptor, tagLength)
                Else
                    tagLength = 0
                End If

                ' A negative length, or a position outside the handle array, stops the load: the
                ' file is closed and the same error message is reported as for a bad version.
                If formulaLength < 0 OrElse commentLength < 0 OrElse tagLength < 0 OrElse _
                   Row < 0 OrElse Row > UBound(_cellHandles, 1) OrElse _
                   Col < 0 OrElse Col > UBound(_cellHandles, 2) Then
                    'Invalid cell record.
                    FileClose(FileDescriptor)

                    If UseMsgBox Then
                        MsgBox(Rendering.GridHelpers.ErrorMessages(9), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, Rendering.GridHelpers.PrintStrings(2))
                    End If

                    lastMessage = Rendering.GridHelpers.ErrorMessages(9)
                    Return False
                End If

                ' The block holds 12 header bytes plus the three texts, matching the layout
                ' LoadCellData reads. Style is at 0, font at 2, the three lengths at 4, 6 and 8,
                ' the barcode type at 10 and the flags at 11. For example, a formula "AB" and no
                ' comment or tag give a 16-byte block.
                _cellHandles(Row, Col) = Messages.MessageTable.AllocBlock(_cellHeap, 12 + formulaLength + commentLength + tagLength)

                blockPtr = _cellHandles(Row, Col)
                RtlMoveMemory(blockPtr, styleIndex, 2)
                blockPtr = OffsetPointer(blockPtr, 2)
                RtlMoveMemory(blockPtr, fontIndex, 2)
                blockPtr = OffsetPointer(blockPtr, 2)
                RtlMoveMemory(blockPtr, formulaLength, 2)
                blockPtr = OffsetPointer(blockPtr, 2)
                RtlMoveMemory(blockPtr, commentLength, 2)
                blockPtr = OffsetPointer(blockPtr, 2)
                RtlMoveMemory(blockPtr, tagLength, 2)
                blockPtr = OffsetPointer(blockPtr, 2)


                ' The barcode type is stored only in newer files. Older files get 0, and the byte
                ' is still written so that the flags land at offset 11.
                If (VersionNum >= 2640 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3200 AndAlso VersionNum < 4000) OrElse VersionNum >= 4110 Then
                    FileGet(FileDescriptor, barcodeType)
                Else
                    barcodeType = 0
                End If

                RtlMoveMemory(blockPtr, barcodeType, 1)
                blockPtr = OffsetPointer(blockPtr, 1)

                ' The buffer holds the flags byte followed by the formula, comment and tag bytes,
                ' so writing it at offset 11 completes the block in one copy.
                dataLength = 1 + formulaLength + commentLength + tagLength
                ReDim Buffer(dataLength - 1)
                FileGet(FileDescriptor, Buffer)
                ' Bit 128 of the flags is kept only when BinarySearchMerge finds the cell.
                ' Otherwise it is cleared, so stored flags of 134 become 6.
                If (Buffer(0) And 128) Then

                    If BinarySearchMerge(Col, Row) = -1 Then
                        Buffer(0) = Buffer(0) And &H7F
                    End If
                End If
                RtlMoveMemory(blockPtr, Buffer, dataLength)
            Next
        End If

        ' After all cells are in place, each chart's anchor cell is loaded, given a formula made
        ' of string-table entry 39530 followed by the chart's number, and stored again. Chart 2
        ' therefore ends in "2".
        If _layout.ChartCount > 0 Then
            For i = 1 To _layout.ChartCount
                chartItem = _charts(i)
                LoadCellData(chartItem.Row, chartItem.Col, cell, False, True)
                cell.Formula = StringTable.GetString(39530) & CStr(i)
                StoreCell(cell, False)
            Next
        End If
        ' The file is closed only on the success path here. The two error exits close it
        ' themselves before returning.
        FileClose(FileDescriptor)
        Return True
    End Function


#End Region 'Private Methods

End Class
End Namespace
