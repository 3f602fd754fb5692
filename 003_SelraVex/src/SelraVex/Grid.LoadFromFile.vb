Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl

#Region "Private Methods Section"

    Private Function LoadFromFile(ByVal s As String) As Boolean
        Dim i, ReportTitleNum As Integer
        Dim ci As LegacyCellV1()
        Dim tmpString, tmp As String
        Dim chartItem As Chart
        Dim ChartInfo As ComboSpec
        Dim Objs As Object
        Dim tmpInt, tmpInt2 As Integer
        Dim ObjData As ChartSpec
        Dim Col, Row, ChNum, Count, tmpLong, VersionNum, j, k, h As Integer
        Dim tmpBool, tmpBool2 As Boolean
        Dim Buffer As Byte()
        Dim tmpByte3, TmpHorizontalAlignment As Byte
        Dim fn As Font
        Dim tmpColor As System.Drawing.Color
        Dim HeaderFont, tmpFont As String

        Dim tmpPrinterFontSize As Double
        Dim TP As Integer
        Dim tmpInt32 As IntPtr
        Dim FileDescriptor, tmpInt3 As Integer
        Dim dataLength As Integer
        Dim zoomx, zoomy As Single
        Dim tmpByte As Byte
        Dim ListBoxControl As SelraVex.Controls.ComboEditor
        Dim tmpInt8, Header, Footer As Int16
        Dim tmpByte1, tmpByte5, tmpByte6, tmpByte7, tmpByte8 As Int16
        Dim tmpBool1, tmpBool3, tmpBool4, tmpBool5, tmpBool7, tmpBool10 As Boolean
        Dim tmpInt6, tmpInt7, FirstPage As Integer
        Dim STemp As CellInfo
        Dim tmpInt24 As Integer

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

        If Len(Dir$(s)) = 0 Then
            Return False
        End If
        FileDescriptor = FreeFile()
        FileOpen(FileDescriptor, s, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        Seek(FileDescriptor, 1)
        FileGet(FileDescriptor, VersionNum)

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
        FileGet(FileDescriptor, _layout)

        If VersionNum >= GW2_2 Then
            FileGet(FileDescriptor, FrozenRowCount)
            FileGet(FileDescriptor, FrozenColumnCount)
        End If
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
            FileGet(FileDescriptor, _landscapeMode)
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
            FileGet(FileDescriptor, Header)
            FileGet(FileDescriptor, Footer)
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
            .HeaderLineStyle = Header
            .FooterLineStyle = Footer
        End With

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

        FileGet(FileDescriptor, tmpLong)
        For Col = 1 To tmpLong
            FileGet(FileDescriptor, Count)
            _pageBreaks.Add(Count)
        Next Col

        FileGet(FileDescriptor, tmpLong)
        For Col = 1 To tmpLong
            FileGet(FileDescriptor, tmpInt)
            _pageBreaks2.Add(tmpInt)
        Next Col

        tmpString = ReadString(FileDescriptor)

        If Len(tmpString) > 0 Then
            Objs = Split(tmpString, Chr(10), -1)

            ReDim sheetNames(UBound(Objs))

            For Col = 0 To UBound(Objs)
                sheetNames(Col) = CStr(Objs(Col))
            Next Col
        End If

        ReDim _rowInfos(_layout.MaxColumn)
        FileGet(FileDescriptor, _rowInfos)

        For j = 0 To _layout.MaxColumn
            If _rowInfos(j).RowHeight > 0 Then _rowInfos(j).RowHeight *= zoomy
        Next

        ReDim _columnInfos(_layout.MaxRow)

        If (VersionNum >= 2640 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3200 AndAlso VersionNum < 4000) OrElse VersionNum >= 4110 Then
            FileGet(FileDescriptor, _columnInfos)
            For j = 0 To _layout.MaxRow
                If _columnInfos(j).CellWidth > 0 Then _columnInfos(j).CellWidth *= zoomx
            Next
        Else
            ReDim ci(_layout.MaxRow)
            FileGet(FileDescriptor, ci)
            For j = 0 To _layout.MaxRow
                _columnInfos(j).Option0 = 0
                _columnInfos(j).Option1 = ci(j).Option1
                _columnInfos(j).Option2 = ci(j).Option2
                _columnInfos(j).Option3 = ci(j).Option3
                _columnInfos(j).Kind2 = ci(j).Kind
                If ci(j).Width > 0 Then _columnInfos(j).CellWidth = CInt(ci(j).Width * zoomx)
                _columnInfos(j).Option4 = ci(j).Option4
                _columnInfos(j).Option5 = ci(j).Option5
                _columnInfos(j).Option6 = ci(j).Option6
                _columnInfos(j).Option7 = ci(j).Option7
            Next

            ci = Nothing
        End If
        Dim ranges As CellRange()
        ReDim ranges(_layout.MergedRangeCount)
        FileGet(FileDescriptor, ranges)
        tmpInt24 = 0
        For j = 0 To _layout.MergedRangeCount
            If ranges(j).MinCol <> ranges(j).EndColumn OrElse ranges(j).MinRow <> ranges(j).EndRow Then
                ReDim Preserve _mergedRanges(tmpInt24)
                _mergedRanges(tmpInt24) = ranges(j)
                tmpInt24 = tmpInt24 + 1
            End If
        Next

        DoInitSinglCellMerge()

        ReDim _cellHandles(_layout.MaxRow, _layout.MaxColumn)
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

        ChNum = _layout.ChartCount
        _layout.ChartCount = 0

        For i = 1 To ChNum
            FileGet(FileDescriptor, ObjData)

            If VersionNum >= 153 Then
                FileGet(FileDescriptor, tmpBool5)
            End If

            If (VersionNum >= 2720 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3280 AndAlso VersionNum < 4000) OrElse VersionNum >= 4003 Then
                FileGet(FileDescriptor, tmpByte3)
            Else
                tmpByte3 = 3
            End If

            If (VersionNum >= 2630 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3190 AndAlso VersionNum < 4000) OrElse VersionNum >= 4010 Then
                FileGet(FileDescriptor, tmpInt6)
            Else
                tmpInt6 = -1
            End If

            If (VersionNum >= 2720 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3280 AndAlso VersionNum < 4000) OrElse VersionNum >= 4190 Then
                FileGet(FileDescriptor, tmpPrinterFontSize)
            Else
                tmpPrinterFontSize = 0
            End If

            If (VersionNum >= 2800 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3360 AndAlso VersionNum < 4000) OrElse VersionNum >= 4270 Then
                FileGet(FileDescriptor, tmpBool10)
            Else
                tmpBool10 = False
            End If

            AddChart(ObjData.ChartRow, ObjData.ChartColumn)
            chartItem = Chart(ObjData.ChartRow, ObjData.ChartColumn)
            chartItem.SetDataSource(ObjData.DataFirstRow, ObjData.DataFirstCol, ObjData.DataLastRow, ObjData.DataLastCol)
            chartItem.AxesColor = ReadColorFromFile(FileDescriptor)
            chartItem.GridLinesColor = ReadColorFromFile(FileDescriptor)
            chartItem.WallColor = ReadColorFromFile(FileDescriptor)
            chartItem.DisplayAxes = ObjData.DisplayAxes
            chartItem.DisplayAxesLabels = tmpByte3
            chartItem.DisplayGridLines = ObjData.DisplayGridLines
            chartItem.DisplayLegend = ObjData.DisplayLegend
            chartItem.DisplayDataLabels = ObjData.DisplayDataLabels
            chartItem.DisplayCategoryName = tmpBool10
            chartItem.HideDecimalAxisLabel = tmpBool5
            chartItem.ScaleFont = ObjData.ScaleFont
            chartItem.ChartType = ObjData.ChartType
            chartItem.PlotBy = ObjData.PlotBy
            chartItem.LineWidth = ObjData.LineWidth
            chartItem.XAxisLabelAngle = ObjData.XAxisLabelAngle
            chartItem.HideSmallPercentage = tmpInt6
            chartItem.YMin = tmpPrinterFontSize
            For j = 0 To ObjData.SeriesColorCount - 1
                FileGet(FileDescriptor, tmpInt3)
                chartItem.SetSeriesColor(tmpInt3, ReadColorFromFile(FileDescriptor))
            Next j
            chartItem = Nothing
        Next i

        For i = 1 To _layout.PictureCount
            tmpString = ReadString(FileDescriptor)

            FileGet(FileDescriptor, dataLength)
            If dataLength > 0 Then
                tmp = System.IO.Path.GetTempFileName()
                TP = FreeFile()

                FileOpen(TP, tmp, OpenMode.Binary, OpenAccess.Write)

                tmpInt = dataLength Mod 10240
                tmpInt2 = (dataLength - tmpInt) / 10240

                If tmpInt2 > 0 Then
                    ReDim Buffer(10240 - 1)
                    For j = 1 To tmpInt2
                        FileGet(FileDescriptor, Buffer)
                        FilePut(TP, Buffer)

                    Next
                End If

                If tmpInt > 0 Then
                    ReDim Buffer(tmpInt - 1)
                    FileGet(FileDescriptor, Buffer)
                    FilePut(TP, Buffer)
                End If
                Buffer = Nothing
                FileClose(TP)
            End If
            _imageList.Add(tmp, tmpString)
            Kill(tmp)
        Next i

        ReDim ColumnHeaders(_layout.TextBlockCount)
        For i = 0 To _layout.TextBlockCount
            FileGet(FileDescriptor, ColumnHeaders(i).BoxLeft)
            FileGet(FileDescriptor, ColumnHeaders(i).BoxTop)
            FileGet(FileDescriptor, ColumnHeaders(i).BoxRight)
            FileGet(FileDescriptor, ColumnHeaders(i).BoxBottom)
            ColumnHeaders(i).BoxForeColor = ReadColorFromFile(FileDescriptor)
            ColumnHeaders(i).BoxBackColor = ReadColorFromFile(FileDescriptor)
        Next

        ReDim _fontTable(_layout.ComboCount)
        For i = 0 To _layout.ComboCount
            FileGet(FileDescriptor, _fontTable(i).ComboRow)
            FileGet(FileDescriptor, _fontTable(i).ComboColumn)
            FileGet(FileDescriptor, _fontTable(i).ComboFlags)
            _fontTable(i).ComboItemsText = ReadString(FileDescriptor)
        Next
        printSettings.DocumentName = ReadString(FileDescriptor)
        HeaderFont = ReadString(FileDescriptor)
        printSettings.PrinterName = ""
        tmpFont = ReadString(FileDescriptor)
        If Len(tmpFont) Then
            If _layout.PaperKind <> 0 AndAlso _layout.PaperWidth <> 0 AndAlso _layout.PaperHeight <> 0 Then
                Dim ps As System.Drawing.Printing.PaperSize
                ps = New System.Drawing.Printing.PaperSize
                ps.PaperName = tmpFont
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

        If VersionNum >= GW202 Then
            FileGet(FileDescriptor, ReportTitleNum)

            For i = 1 To ReportTitleNum
                FileGet(FileDescriptor, tmpLong)
                FileGet(FileDescriptor, TmpHorizontalAlignment)

                If (VersionNum >= 2480 AndAlso VersionNum < 3000) OrElse VersionNum >= 3004 Then
                    FileGet(FileDescriptor, tmpInt8)
                End If

                FileGet(FileDescriptor, tmpBool2)
                tmp = ReadString(FileDescriptor)
                fn = ReadFont(FileDescriptor)
                tmpColor = ReadColorFromFile(FileDescriptor)
                reportTitles.Add(New ReportTitle(tmp, fn, TmpHorizontalAlignment, tmpColor, tmpBool2, tmpLong * zoomy))
                reportTitles.Item(i).AlignTo = tmpInt8

                If VersionNum >= 121 Then
                    tmpString = ReadString(FileDescriptor)
                    reportTitles.Item(i).ImageKey = tmpString
                End If
            Next
        End If

        For i = 1 To _layout.MaxRow
            If _columnInfos(i).Kind2 = 1 Then
                EnsureComboEditor(i)
                ListBoxControl = FindColumnHeader(i)

                FileGet(FileDescriptor, ChartInfo)

                If (VersionNum >= 2820 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3380 AndAlso VersionNum < 4000) OrElse VersionNum >= 4290 Then
                    FileGet(FileDescriptor, tmpBool3)
                    FileGet(FileDescriptor, tmpBool4)
                    FileGet(FileDescriptor, tmpBool7)
                End If

                With ListBoxControl
                    Me.SuspendLayout()
                    .Visible = False
                    Me.ResumeLayout(False)

                    .ListRows = ChartInfo.ListRows
                    .DropdownListWidth = ChartInfo.DropdownListWidth
                    .AutoComplete = tmpBool3
                    .Locked = tmpBool4
                    .Sorted = tmpBool7

                    .GetItems().Clear()

                End With

                tmpString = ReadString(FileDescriptor)
                If Len(tmpString) > 0 Then
                    Objs = Split(tmpString, Chr(11), -1)
                    For j = LBound(Objs) To UBound(Objs)
                        ListBoxControl.GetItems().Add(CStr(Objs(j)))
                    Next j
                End If

            End If          'Combo Box
        Next i

        tmpByte = 0

        If _layout.CellRecordCount > 0 Then
            For i = 1 To _layout.CellRecordCount
                FileGet(FileDescriptor, Col)
                FileGet(FileDescriptor, Row)
                FileGet(FileDescriptor, tmpByte5)
                FileGet(FileDescriptor, tmpByte1)
                FileGet(FileDescriptor, tmpByte7)
                FileGet(FileDescriptor, tmpByte6)
                If (VersionNum >= 2681 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3241 AndAlso VersionNum < 4000) OrElse VersionNum >= 4151 Then
                    FileGet(FileDescriptor, tmpByte8)
                Else
                    tmpByte8 = 0
                End If

                If tmpByte7 < 0 OrElse tmpByte6 < 0 OrElse tmpByte8 < 0 OrElse _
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

                _cellHandles(Row, Col) = Messages.MessageTable.AllocBlock(_cellHandle, 12 + tmpByte7 + tmpByte6 + tmpByte8)

                tmpInt32 = _cellHandles(Row, Col)
                RtlMoveMemory(tmpInt32, tmpByte5, 2)
                tmpInt32 = OffsetPointer(tmpInt32, 2)
                RtlMoveMemory(tmpInt32, tmpByte1, 2)
                tmpInt32 = OffsetPointer(tmpInt32, 2)
                RtlMoveMemory(tmpInt32, tmpByte7, 2)
                tmpInt32 = OffsetPointer(tmpInt32, 2)
                RtlMoveMemory(tmpInt32, tmpByte6, 2)
                tmpInt32 = OffsetPointer(tmpInt32, 2)
                RtlMoveMemory(tmpInt32, tmpByte8, 2)
                tmpInt32 = OffsetPointer(tmpInt32, 2)


                If (VersionNum >= 2640 AndAlso VersionNum < 3000) OrElse (VersionNum >= 3200 AndAlso VersionNum < 4000) OrElse VersionNum >= 4110 Then
                    FileGet(FileDescriptor, tmpByte)
                Else
                    tmpByte = 0
                End If

                RtlMoveMemory(tmpInt32, tmpByte, 1)
                tmpInt32 = OffsetPointer(tmpInt32, 1)

                dataLength = 1 + tmpByte7 + tmpByte6 + tmpByte8
                ReDim Buffer(dataLength - 1)
                FileGet(FileDescriptor, Buffer)
                If (Buffer(0) And 128) Then

                    If BinarySearchMerge(Col, Row) = -1 Then
                        Buffer(0) = Buffer(0) And &H7F
                    End If
                End If
                RtlMoveMemory(tmpInt32, Buffer, dataLength)
            Next
        End If

        If _layout.ChartCount > 0 Then
            For i = 1 To _layout.ChartCount
                chartItem = _charts(i)
                LoadCellData(chartItem.Row, chartItem.Col, STemp, False, True)
                STemp.Formula = StringTable.GetString(39530) & CStr(i)
                StoreCell(STemp, False)
            Next
        End If
        FileClose(FileDescriptor)
        Return True
    End Function


#End Region 'Private Methods

End Class
End Namespace
