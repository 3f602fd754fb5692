Namespace SelraVex

    ' The engine swaps row and column names throughout: MinCol/EndColumn are rows and
    ' MinRow/EndRow are columns.
    Friend Structure CellRange
        Public MinCol, MinRow, EndColumn, EndRow As Integer
    End Structure

    ' Grid-wide settings, read whole with FileGet from the binary file format. As in CellRange,
    ' MinColumn/MaxColumn are the fixed-row count and the last row, MinRow/MaxRow the fixed-column
    ' count and the last column.
    Friend Structure GridLayout
        Public MinColumn, MinRow, MaxColumn, MaxRow As Integer
        Public ActiveRange, SelectionRange As CellRange
        Public SelectionMode As Short
        Public ScrollBarMode, BorderMode, MoveDirection, HeaderMode, SelectionStyle, ColumnResizeMode, FilterMode, AppearanceStyle As Byte
        Public AutoFilter, CellDragFill, ShowHScroll, ShowVScroll, WrapText, Locked, IsReadOnly, IsProtected, IsEmpty, IsSelecting, HasCellBorder, DirectEdit, DisplayRowNumber, AllowUserSort As Boolean
        Public DateFormatCode As Integer
        Public RowHeightFactor, LastStyleIndex, LastFontIndex As Short
        Public ChartCount, PictureCount, CellRecordCount, MergedRangeCount, PaperKind, PaperWidth, PaperHeight As Integer
        Public LeftMarginValue, RightMarginValue, TopMarginValue, BottomMarginValue, HeaderMarginValue, FooterMarginValue As Single
        Public LandscapeValue, PrintFixedRowValue, PrintFixedColumnValue, PrintGridLinesValue, CenterHorizontallyValue, CenterVerticallyValue As Boolean
        Public PrintTitleRowsValue, PrintTitleColumnsValue, PrintBottomTitleRowsValue, PrintRowsValue, PrintColumnsValue, ThinBorderLineWidthValue, ThickBorderLineWidthValue As Integer
    End Structure

    ' One cell. Its native block holds StyleIndex, FontIndex, the three text lengths, BarcodeType
    ' and Flags (12 bytes), then Formula, Comment and Tag.
    Friend Structure CellInfo
        Public Row, Column As Integer
        Public StyleIndex, FontIndex As Short
        Public BarcodeType, Flags As Byte
        Public Formula, Comment, Tag, DisplayText As String
        Public HasValue, HasFormula As Boolean
    End Structure

    ' Alignment: bits 0-1 horizontal, 2-3 vertical, 16 and 32 flags, 6-7 sort indicator.
    ' FormatKind holds a MaskEnum value. Option0 to Option7 are the old file format's fields.
    Friend Structure ColumnInfo
        Public Kind2, Alignment, FormatKind, BarcodeType, MaxLength, FormatIndex As Byte
        Public DecimalPlaces As Short
        Public CellWidth, FieldIndex As Integer
        Public Visible, IsBindable As Boolean
        Public Option0, Option1, Option2, Option3, Option4, Option5, Option6, Option7 As Byte
    End Structure

    Friend Structure RowInfo
        Public RowHeight As Short
        Public Visible, Locked, IsSelected As Boolean
    End Structure

    ' A style parsed from text; each flag bit marks one value as set.
    Friend Structure CellFormat
        Public FirstFlags, SecondFlags As Byte
        Public FirstValueA, FirstValueB, FirstValueE As Boolean
        Public FirstValueC As Single
        Public FirstValueD As String
        Public SecondValueA, SecondValueB As Color
        Public SecondValueC, SecondValueD, SecondValueE, SecondValueF, SecondValueG, SecondValueH As Byte
    End Structure

    ' Font table entry. FontStyleBits: 1 bold, 2 italic, 4 underline, 8 strikeout.
    Friend Structure CellStyle
        Public FontName As String
        Public FontSize As Single
        Public FontStyleBits, ComboFlags As Byte
    End Structure

    ' Style table entry. BoxBottom's low three bits hold a MaskEnum value.
    Friend Structure CellStyle2
        Public BoxLeft, BoxTop, BoxRight, BoxBottom As Byte
        Public BoxForeColor, BoxBackColor As Color
    End Structure

    Friend Structure CellAppearance
        Public BackColor, BackColorAlternate, EditorBackColor, BackColorBkg, CommentColor, FixedBackColor, ScrollBarColor, SelectionBorderColor, ForeColor, FixedForeColor, GridColor, CommentIndicatorColor, BorderColor, CellBorderColor, EditorForeColor, DisabledForeColor, Color17 As Color
        Public SelectionBackColor, FixedSelectionBackColor, ActiveCellBackColor, ArrowColor, EvenRowBackColor, OddRowBackColor As Color
    End Structure

    ' The clipboard records below are copied from native memory; their sizes are the strides
    ' the paste code steps by (36, 32, 104 and 8 bytes).
    Friend Structure PasteHeader
        Public RowCount, ColCount, ChartCount, SeriesColorCount, MergeCount, FontNamesLength, CommentsLength As Integer
        Public HasRowHeights, HasColWidths As Boolean
    End Structure

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Size:=32)>
    Friend Structure CellRecord
        Public ForeColor, BackColor As ColorRecord
        Public FontSize As Single
        Public FontStyleBits, Flags, Alignment, BoxLeft, BoxTop, BoxRight, BoxBottom As Byte
    End Structure

    Friend Structure ChartRecord
        Public PTopRow, PLeftCol, PDSN1Range, PDSN2Range, PDSX1Range, PDSX2Range, nChartType, nPlotType As Integer
        Public clrAxesColor, clrGridLinesColor, clrWallColor As ColorRecord
        Public bDisplayAxes, bDisplayGridLines, bDisplayLegend, bDisplayDataLabels, bDisplayCategoryName, bScaleFont As Boolean
        Public bDisplayAxesLabels As Byte
        Public bHideSmallPercentage, lLineWidth, lXAxisLabelAngle, lSeriesCount As Integer
        Public dYMin As Double
    End Structure

    ' A known colour keeps its KnownColor value, any other colour its ARGB value.
    Friend Structure ColorRecord
        Public ColorValue As Integer
        Public IsKnownColor As Boolean
    End Structure

    Friend Structure ChartSpec
        Public ChartRow, ChartColumn, DataFirstRow, DataFirstCol, DataLastRow, DataLastCol, ChartType, PlotBy, LineWidth, XAxisLabelAngle, SeriesColorCount As Integer
        Public DisplayAxes, DisplayGridLines, DisplayLegend, DisplayDataLabels, ScaleFont As Boolean
    End Structure

    Friend Structure ComboSpec
        Public ListRows, DropdownListWidth As Integer
    End Structure

    Friend Structure LegacyCellV1
        Public Option1, Option2, Option3, Kind As Byte
        Public Width As Integer
        Public Option4, Option5, Option6, Option7 As Byte
    End Structure

End Namespace
