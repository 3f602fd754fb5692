Namespace SelraVex
    ''' <summary>
    ''' A chart anchored at cell (Row, Col) over the data range FirstRow..LastRow by FirstCol..LastCol.
    ''' Before drawing, the grid hands it the texts of that range (SetData). A first row or column
    ''' that is not numeric holds the category and series names. PlotBy Rows makes each data row a
    ''' series. DrawChart draws with GDI into the rectangle given by SetChartRect.
    ''' </summary>
    Public Class Chart
        Public Enum AxesLabelsEnum
            None = 0
            XAxis = 1
            YAxis = 2
            Both = 3
        End Enum

        ''' <summary>The 3D types are drawn like their flat twins; Area is drawn as a line.</summary>
        Public Enum ChartTypeEnum
            ColumnClustered = 0
            Line = 1
            Pie = 2
            ColumnClustered3D = 3
            Line3D = 4
            Pie3D = 5
            Area = 6
            Scatter = 7
        End Enum

        Public Enum PlotTypeEnum As Byte
            Columns = 0
            Rows = 1
        End Enum

        ''' <summary>
        ''' Colours are written as &amp;HRRGGBB with no alpha. SeriesColor ORs in an opaque alpha
        ''' and takes entry (series Mod 8), so series 9 reuses entry 1.
        ''' </summary>
        Private Shared ReadOnly Palette As Integer() = {&H9999FF, &H993366, &HFFFFCC, &HCCFFFF, &H660066, &HFF8080, &H66CC, &HCCCCFF}
        ''' <summary>
        ''' Holds only the colours set through SetSeriesColor, keyed and kept in ascending order by
        ''' series number.
        ''' </summary>
        Private ReadOnly _seriesColors As New SortedList(Of Integer, Color)
        ''' <summary>
        ''' Set by SetData. DrawChart draws nothing while this is Nothing.
        ''' </summary>
        Private _data As String(,)
        ''' <summary>
        ''' Set by SetChartRect. While its width or height is zero or less, DrawChart returns at
        ''' once.
        ''' </summary>
        Private _area As Rectangle
        Private _printMode As Boolean
        ''' <summary>
        ''' Device scale factors, used only in print mode: X scales line widths and Y scales the
        ''' font height.
        ''' </summary>
        Private _scaleX As Single = 1
        Private _scaleY As Single = 1

        Public Property Row As Integer
        Public Property Col As Integer
        Public Property FirstRow As Integer
        Public Property FirstCol As Integer
        Public Property LastRow As Integer
        Public Property LastCol As Integer
        Public Property Font As Font = Control.DefaultFont
        Public Property AxesColor As Color = Color.Black
        Public Property GridLinesColor As Color = Color.Silver
        Public Property WallColor As Color = Color.White
        Public Property BlackAndWhite As Boolean
        Public Property ChartType As ChartTypeEnum
        Public Property PlotBy As PlotTypeEnum
        Public Property DisplayAxes As Boolean = True
        Public Property DisplayAxesLabels As AxesLabelsEnum = AxesLabelsEnum.Both
        Public Property DisplayGridLines As Boolean = True
        Public Property DisplayLegend As Boolean = True
        Public Property DisplayDataLabels As Boolean
        Public Property DisplayCategoryName As Boolean
        Public Property HideDecimalAxisLabel As Boolean
        Public Property ScaleFont As Boolean
        Public Property LineWidth As Integer = 1
        Public Property XAxisLabelAngle As Integer
        ''' <summary>Pie slices below this percentage get no data label; -1 labels every slice.</summary>
        Public Property HideSmallPercentage As Integer = -1
        ''' <summary>
        ''' The value axis always takes in YMin. Its range starts at YMin and widens to every value,
        ''' so with YMin 0 and values 3..8 the axis runs from 0 to 8.
        ''' </summary>
        Public Property YMin As Double

        Public Sub SetDataSource(ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer)
            Me.FirstRow = firstRow
            Me.FirstCol = firstCol
            Me.LastRow = lastRow
            Me.LastCol = lastCol
        End Sub

        ''' <summary>The texts of the data range, indexed (row - FirstRow, col - FirstCol).</summary>
        Friend Sub SetData(ByVal texts As String(,))
            _data = texts
        End Sub

        ''' <summary>Series colours set by series number; unset series take the default palette.</summary>
        Public Sub SetSeriesColor(ByVal series As Integer, ByVal color As Color)
            ' Setting a series number again replaces its earlier colour.
            _seriesColors(series) = color
        End Sub

        ''' <summary>
        ''' Counts only the series given a colour by SetSeriesColor, not the series in the data.
        ''' </summary>
        Public Function GetSeriesCount() As Integer
            Return _seriesColors.Count
        End Function

        ''' <summary>
        ''' index is a position in ascending series-number order, not a series number. With colours
        ''' set for series 5 and 2, index 0 returns 2.
        ''' </summary>
        Public Function GetSeriesKeyAt(ByVal index As Integer) As Integer
            Return _seriesColors.Keys(index)
        End Function

        ''' <summary>
        ''' Uses the same ordering as GetSeriesKeyAt, so the same index pairs a series number with
        ''' its colour.
        ''' </summary>
        Public Function GetSeriesColorAt(ByVal index As Integer) As Color
            Return _seriesColors.Values(index)
        End Function

        Public Sub SetChartRect(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            _area = New Rectangle(x, y, width, height)
        End Sub

        ''' <summary>In print mode line widths and fonts follow the device scale set by SetScaleX/SetScaleY.</summary>
        Public Sub SetPrintMode(ByVal value As Boolean)
            _printMode = value
        End Sub

        Public Sub SetScaleX(ByVal value As Single)
            _scaleX = value
        End Sub

        Public Sub SetScaleY(ByVal value As Single)
            _scaleY = value
        End Sub

        Private Function SeriesColor(ByVal index As Integer) As Color
            Dim c As Color
            If Not _seriesColors.TryGetValue(index, c) Then c = Color.FromArgb(&HFF000000 Or Palette(index Mod Palette.Length))
            If BlackAndWhite Then
                ' Luma weights turn the colour into a grey of equal brightness. Pure red (255, 0,
                ' 0) gives grey 76.
                Dim gray As Integer = CInt(0.299 * c.R + 0.587 * c.G + 0.114 * c.B)
                c = Color.FromArgb(gray, gray, gray)
            End If
            Return c
        End Function

        ''' <summary>
        ''' hdc is a GDI device context handle. The method lays out margins in font-height units,
        ''' draws either a pie or an axis chart, then the legend, and restores the DC's original
        ''' font before it returns.
        ''' </summary>
        Public Sub DrawChart(ByVal hdc As Integer)
            If _data Is Nothing OrElse _area.Width <= 0 OrElse _area.Height <= 0 Then Return
            ' The top-right cell lies in the first row but outside the first column, and the
            ' bottom-left cell lies in the first column but outside the first row. Numeric text
            ' there means there is no header. For a 3x4 range with names in row 0 and column 0,
            ' top = 1 and left = 1.
            Dim top As Integer = If(IsNumeric(_data(0, _data.GetUpperBound(1))), 0, 1)
            Dim left As Integer = If(IsNumeric(_data(_data.GetUpperBound(0), 0)), 0, 1)
            Dim byRows As Boolean = (PlotBy = PlotTypeEnum.Rows)
            ' Continuing that example, plotting by columns gives series = 4 - 1 = 3 and cats = 3 -
            ' 1 = 2.
            Dim series As Integer = If(byRows, _data.GetLength(0) - top, _data.GetLength(1) - left)
            Dim cats As Integer = If(byRows, _data.GetLength(1) - left, _data.GetLength(0) - top)
            ' item(s, -1) is the name of series s, item(-1, c) the name of category c.
            Dim item = Function(s As Integer, c As Integer) As String
                           ' With no header row (top = 0), asking for a category name yields row
                           ' -1. The check below then returns "" instead of indexing outside the
                           ' array.
                           Dim r As Integer = top + If(byRows, s, c)
                           Dim k As Integer = left + If(byRows, c, s)
                           Return If(r < 0 OrElse k < 0, "", _data(r, k))
                       End Function
            ' Val reads the leading number of the text. Empty or non-numeric text counts as 0.
            Dim value = Function(s As Integer, c As Integer) Val(item(s, c))
            ' A range that holds only header cells leaves nothing to plot.
            If series <= 0 OrElse cats <= 0 Then Return

            ' Converts points to pixels at 96 DPI, so 9 pt gives 12 px. In print mode the result
            ' is also multiplied by _scaleY.
            Dim fontPx As Single = Font.SizeInPoints * 96 / 72 * If(_printMode, _scaleY, 1)
            ' Scales with the smaller side of the area relative to 200 px. A 400x300 area turns 12
            ' px into 18 px.
            If ScaleFont Then fontPx = fontPx * Math.Min(_area.Width, _area.Height) / 200
            ' gap is the font's pixel height. It is the unit for every margin, label box and
            ' legend row below.
            Dim gap As Integer = Math.Max(1, CInt(fontPx))
            Dim lineW As Integer = Math.Max(1, CInt(LineWidth * If(_printMode, _scaleX, 1)))
            Dim isPie As Boolean = (ChartType = ChartTypeEnum.Pie OrElse ChartType = ChartTypeEnum.Pie3D)
            ' Tested as bit flags, so Both (3) turns on both axes. Pies never get axis labels.
            Dim xLabels As Boolean = Not isPie AndAlso (DisplayAxesLabels And AxesLabelsEnum.XAxis) <> 0
            Dim yLabels As Boolean = Not isPie AndAlso (DisplayAxesLabels And AxesLabelsEnum.YAxis) <> 0
            ' Example with a 400x300 area and gap 12: the plot starts at (12, 12) sized 376x276.
            ' The legend takes 100, leaving width 276. X labels take 24 of the height, leaving
            ' 252. Y labels move X to 48 and leave width 240.
            Dim plot As Rectangle = Rectangle.Inflate(_area, -gap, -gap)
            If DisplayLegend Then plot.Width -= _area.Width \ 4
            If xLabels Then plot.Height -= gap * 2
            If yLabels Then plot.X += gap * 3 : plot.Width -= gap * 3
            ' All of these early returns happen before any GDI object is created, so nothing is
            ' left selected or undeleted.
            If plot.Width <= 0 OrElse plot.Height <= 0 Then Return

            ' A negative height asks GDI for the character height rather than the cell height. 700
            ' and 400 are the bold and normal weights, and 1 is DEFAULT_CHARSET.
            Dim hFont As Integer = NativeInterop.NativeMethods.CreateFontW(-gap, 0, 0, 0, If(Font.Bold, 700, 400), If(Font.Italic, 1, 0), If(Font.Underline, 1, 0), 0, 1, 0, 0, 0, 0, Font.Name)
            Dim oldFont As Integer = NativeInterop.NativeMethods.SelectObject(hdc, hFont)
            ' 1 is TRANSPARENT, so text does not paint a background box over bars or grid lines.
            NativeInterop.NativeMethods.SetBkMode(hdc, 1)
            NativeInterop.NativeMethods.SetTextColor(hdc, ColorTranslator.ToWin32(AxesColor))

            If isPie Then
                ' A pie plots only series 0, and negative values count as zero. If every value is
                ' zero, each slice is skipped, so the division by total never runs.
                Dim total As Double = 0
                For c As Integer = 0 To cats - 1
                    total += Math.Max(0, value(0, c))
                Next
                Dim radius As Integer = Math.Min(plot.Width, plot.Height) \ 2
                Dim cx As Integer = plot.Left + plot.Width \ 2
                Dim cy As Integer = plot.Top + plot.Height \ 2
                ' Starts at 12 o'clock. Angles grow counter-clockwise, and y is subtracted because
                ' screen y grows downward. Values 1 and 3 give slices from 90° to 180° and from
                ' 180° to 450°.
                Dim angle As Double = Math.PI / 2
                For c As Integer = 0 To cats - 1
                    Dim v As Double = Math.Max(0, value(0, c))
                    If v = 0 Then Continue For
                    ' GDI draws the slice counter-clockwise from the first radial to the second.
                    Dim a1 As Double = angle, a2 As Double = angle + v / total * 2 * Math.PI
                    ' Each category gets its own colour, matching the legend, which also lists
                    ' categories for pies.
                    Paint(hdc, SeriesColor(c), AxesColor, 1, Sub() NativeInterop.NativeMethods.Pie(hdc, cx - radius, cy - radius, cx + radius, cy + radius, cx + CInt(Math.Cos(a1) * radius), cy - CInt(Math.Sin(a1) * radius), cx + CInt(Math.Cos(a2) * radius), cy - CInt(Math.Sin(a2) * radius)))
                    ' Example: with total 50 and v = 2, the slice is 4%, so it gets no label when
                    ' HideSmallPercentage is 5.
                    If DisplayDataLabels AndAlso (HideSmallPercentage < 0 OrElse v / total * 100 >= HideSmallPercentage) Then
                        ' The label is centred at 70% of the radius along the slice's mid-angle.
                        ' The box is two radii wide and two gaps high, and flags 5 centre it both
                        ' ways. Without DisplayCategoryName it shows the series-0 cell text.
                        Label(hdc, If(DisplayCategoryName, item(-1, c), item(0, c)), cx + CInt(Math.Cos((a1 + a2) / 2) * radius * 0.7) - radius, cy - CInt(Math.Sin((a1 + a2) / 2) * radius * 0.7) - gap, radius * 2, gap * 2, 5)
                    End If
                    angle = a2
                Next
            Else
                ' lo and hi start at YMin, so the scale includes YMin even when every value lies
                ' above or below it.
                Dim lo As Double = YMin, hi As Double = YMin
                For s As Integer = 0 To series - 1
                    For c As Integer = 0 To cats - 1
                        lo = Math.Min(lo, value(s, c))
                        hi = Math.Max(hi, value(s, c))
                    Next
                Next
                ' Flat data, such as all values and YMin equal to 0, would make hi - lo zero and
                ' divide by it in yOf. Widening the range by 1 avoids that.
                If hi <= lo Then hi = lo + 1
                ' Maps lo to plot.Bottom and hi to plot.Top linearly. With lo -2, hi 8 and a
                ' height of 200, value 0 lands at Bottom - 40.
                Dim yOf = Function(v As Double) plot.Bottom - CInt((v - lo) / (hi - lo) * plot.Height)
                ' Bars and the horizontal axis stand on zero when the range crosses it, and
                ' otherwise on lo.
                Dim baseY As Integer = yOf(Math.Max(lo, 0))
                ' slot is the width given to each category. Points sit at slot centres.
                Dim slot As Single = CSng(plot.Width / Math.Max(1, cats))

                ' The wall is filled with WallColor and edged in GridLinesColor; that edge stands
                ' in for the outermost grid lines.
                Paint(hdc, WallColor, GridLinesColor, 1, Sub() NativeInterop.NativeMethods.Rectangle(hdc, plot.Left, plot.Top, plot.Right, plot.Bottom))
                ' Six ticks split the range into five steps. Grid lines go only at the four inner
                ' ticks. Labels go at all six, right-aligned and vertically centred (flags 6) in
                ' the three-gap margin.
                For i As Integer = 0 To 5
                    Dim v As Double = lo + (hi - lo) * i / 5
                    If DisplayGridLines AndAlso i > 0 AndAlso i < 5 Then DrawLine(hdc, plot.Left, yOf(v), plot.Right, yOf(v), GridLinesColor, 1)
                    If yLabels Then Label(hdc, Format(v, If(HideDecimalAxisLabel, "0", "0.##")), plot.Left - gap * 3, yOf(v) - gap, gap * 3 - 2, gap * 2, 6)
                Next
                For s As Integer = 0 To series - 1
                    Dim color As Color = SeriesColor(s)
                    Dim px, py As Integer
                    For c As Integer = 0 To cats - 1
                        Dim x As Integer = plot.Left + CInt(slot * (c + 0.5))
                        Dim y As Integer = yOf(value(s, c))
                        Select Case ChartType
                            Case ChartTypeEnum.ColumnClustered, ChartTypeEnum.ColumnClustered3D
                                ' The bars of one category share 80% of the slot, with 10% left on
                                ' each side. With slot 60 and 3 series, barW = 16, and series 1 of
                                ' category 0 spans 22 to 38 from plot.Left.
                                Dim barW As Single = slot * 0.8F / series
                                ' Min and Max order the top and bottom edges, so negative values
                                ' hang down from baseY.
                                Dim bar As Rectangle = Rectangle.FromLTRB(plot.Left + CInt(slot * (c + 0.1) + barW * s), Math.Min(y, baseY), plot.Left + CInt(slot * (c + 0.1) + barW * (s + 1)), Math.Max(y, baseY))
                                Paint(hdc, color, color, 1, Sub() NativeInterop.NativeMethods.Rectangle(hdc, bar.Left, bar.Top, bar.Right, bar.Bottom))
                            Case ChartTypeEnum.Scatter
                                ' Scatter draws a 6x6 square at the category's slot centre. Its x
                                ' comes from the category position, not from a value.
                                Paint(hdc, color, color, 1, Sub() NativeInterop.NativeMethods.Rectangle(hdc, x - 3, y - 3, x + 3, y + 3))
                            Case Else
                                ' Locals declared inside a VB loop keep their values between
                                ' passes, so px and py may still hold the previous series' last
                                ' point. The c > 0 check stops the first point from joining to it.
                                If c > 0 Then DrawLine(hdc, px, py, x, y, color, lineW)
                        End Select
                        ' The box is one slot wide and two gaps high, ending just above the point.
                        ' Centre and bottom alignment (9) make the text sit on the point.
                        If DisplayDataLabels Then Label(hdc, If(DisplayCategoryName, item(-1, c), item(s, c)), x - CInt(slot) \ 2, y - gap * 2, CInt(slot), gap * 2, 9)
                        px = x
                        py = y
                    Next
                Next
                If DisplayAxes Then
                    DrawLine(hdc, plot.Left, plot.Top, plot.Left, plot.Bottom, AxesColor, 1)
                    ' The horizontal axis is drawn at baseY, which is the zero line whenever the
                    ' range crosses zero.
                    DrawLine(hdc, plot.Left, baseY, plot.Right, baseY, AxesColor, 1)
                End If
                If xLabels Then
                    ' Escapement and orientation are given in tenths of a degree, so an angle of
                    ' 45 becomes 450.
                    Dim xFont As Integer = NativeInterop.NativeMethods.CreateFontW(-gap, 0, XAxisLabelAngle * 10, XAxisLabelAngle * 10, If(Font.Bold, 700, 400), If(Font.Italic, 1, 0), 0, 0, 1, 0, 0, 0, 0, Font.Name)
                    NativeInterop.NativeMethods.SelectObject(hdc, xFont)
                    For c As Integer = 0 To cats - 1
                        Label(hdc, item(-1, c), plot.Left + CInt(slot * c), plot.Bottom + 2, CInt(slot), gap * 2, 1)
                    Next
                    ' The base font is selected back first, because a GDI object should not be
                    ' deleted while it is selected into a DC.
                    NativeInterop.NativeMethods.SelectObject(hdc, hFont)
                    NativeInterop.NativeMethods.DeleteObject(xFont)
                End If
            End If

            If DisplayLegend Then
                ' The legend fills the quarter of the area's width that was held back from the
                ' plot.
                Dim lx As Integer = _area.Right - _area.Width \ 4
                ' Pies list one row per category, and other charts one row per series. Each row is
                ' two gaps high.
                For i As Integer = 0 To If(isPie, cats, series) - 1
                    Dim ly As Integer = _area.Top + gap + i * gap * 2
                    Dim c As Color = SeriesColor(i)
                    Paint(hdc, c, c, 1, Sub() NativeInterop.NativeMethods.Rectangle(hdc, lx, ly + gap \ 2, lx + gap, ly + gap * 3 \ 2))
                    ' Names come from the header column or row. Without a header, item returns ""
                    ' and the row shows only its swatch.
                    Label(hdc, If(isPie, item(-1, i), item(i, -1)), lx + gap * 3 \ 2, ly, _area.Right - lx - gap * 3 \ 2, gap * 2, 4)
                Next
            End If
            ' The DC gets its original font back, which leaves hFont unselected so it can be
            ' deleted.
            NativeInterop.NativeMethods.SelectObject(hdc, oldFont)
            NativeInterop.NativeMethods.DeleteObject(hFont)
        End Sub

        ''' <summary>Selects a brush and a pen of the given colours and width while draw runs.</summary>
        Private Shared Sub Paint(ByVal hdc As Integer, ByVal fill As Color, ByVal edge As Color, ByVal width As Integer, ByVal draw As Action)
            Dim brush As Integer = NativeInterop.NativeMethods.CreateSolidBrush(ColorTranslator.ToWin32(fill))
            ' Pen style 0 is PS_SOLID. Filled shapes such as Rectangle and Pie use the selected
            ' brush for the inside and the pen for the outline.
            Dim pen As Integer = NativeInterop.NativeMethods.CreatePen(0, width, ColorTranslator.ToWin32(edge))
            Dim oldBrush As Integer = NativeInterop.NativeMethods.SelectObject(hdc, brush)
            Dim oldPen As Integer = NativeInterop.NativeMethods.SelectObject(hdc, pen)
            draw()
            ' The original objects are put back before deleting, because the new brush and pen
            ' must not be deleted while selected.
            NativeInterop.NativeMethods.SelectObject(hdc, oldBrush)
            NativeInterop.NativeMethods.SelectObject(hdc, oldPen)
            NativeInterop.NativeMethods.DeleteObject(brush)
            NativeInterop.NativeMethods.DeleteObject(pen)
        End Sub

        Private Shared Sub DrawLine(ByVal hdc As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal color As Color, ByVal width As Integer)
            Dim p As NativeInterop.NativeMethods.Point2
            Paint(hdc, color, color, width, Sub()
                                                ' MoveToEx writes the previous current position into
                                                ' p, which is not read afterwards.
                                                NativeInterop.NativeMethods.MoveToEx(hdc, x1, y1, p)
                                                NativeInterop.NativeMethods.LineTo(hdc, x2, y2)
                                            End Sub)
        End Sub

        ''' <summary>One line of text in the box (x, y, width, height); flags are DrawText alignments (1 centre, 2 right, 4 middle, 8 bottom).</summary>
        Private Shared Sub Label(ByVal hdc As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal flags As Integer)
            Dim r As NativeInterop.NativeMethods.Rect
            NativeInterop.NativeMethods.SetRect(r, x, y, x + width, y + height)
            ' A length of -1 lets DrawTextW measure the string itself. &H120 adds DT_SINGLELINE
            ' and DT_NOCLIP; the middle and bottom alignments take effect only on a single line,
            ' and the text may run outside the box.
            NativeInterop.NativeMethods.DrawTextW(New IntPtr(hdc), text, -1, r, flags Or &H120)
        End Sub
    End Class
End Namespace
