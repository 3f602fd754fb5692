Namespace SelraVex
    ''' <summary>
    ''' A column's settings (Grid.Column), kept in the engine's column record. Its Alignment byte
    ''' holds the alignment in bits 0-3, locked in bit 16, "no tab stop" in bit 32 and the sort
    ''' indicator in bits 6-7.
    ''' </summary>
    Public Class Column
        ''' <summary>
        ''' Column keeps no settings of its own. Every property reads or writes the grid's column
        ''' record at _index each time, so two Column objects for the same index always agree.
        ''' </summary>
        Private ReadOnly _grid As Grid
        Private ReadOnly _index As Integer

        Friend Sub New(ByVal grid As Grid, ByVal index As Integer)
            _grid = grid
            _index = index
        End Sub

        Public Property Visible As Boolean
            Get
                Return _grid.ColumnInfos(_index).Visible
            End Get
            Set(ByVal value As Boolean)
                _grid.ColumnInfos(_index).Visible = value
                ' Visible, Width, Alignment and UserSortIndicator refresh the layout after
                ' writing. Mask, DecimalLength, MaxLength, Locked and TabStop only change the
                ' record.
                _grid.RefreshLayout()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _grid.ColumnInfos(_index).CellWidth
            End Get
            Set(ByVal value As Integer)
                _grid.ColumnInfos(_index).CellWidth = value
                _grid.RefreshLayout()
            End Set
        End Property

        ''' <summary>A ComboBox column gets a drop-down list of its own (Grid.ComboBox(col)).</summary>
        Public Property CellType As CellTypeEnum
            Get
                ' The getter reads Kind2 directly, while the setter goes through the grid's
                ' SetColumnCellType.
                Return CType(_grid.ColumnInfos(_index).Kind2, CellTypeEnum)
            End Get
            Set(ByVal value As CellTypeEnum)
                _grid.SetColumnCellType(_index, value)
            End Set
        End Property

        Public Property Alignment As AlignmentEnum
            Get
                ' Only the low four bits hold the alignment. The higher bits hold flags and the
                ' sort indicator, so they are masked off before conversion.
                Return CType(Grid.SwapAlignment(_grid.ColumnInfos(_index).Alignment And 15), AlignmentEnum)
            End Get
            Set(ByVal value As AlignmentEnum)
                ' &HF0 keeps the values 16 (locked), 32 (no tab stop) and the sort indicator at 64
                ' and 128 while the low nibble is replaced.
                _grid.ColumnInfos(_index).Alignment = CByte((_grid.ColumnInfos(_index).Alignment And &HF0) Or Grid.SwapAlignment(value))
                _grid.RefreshLayout()
            End Set
        End Property

        Public Property Mask As MaskEnum
            Get
                Return CType(_grid.ColumnInfos(_index).FormatKind, MaskEnum)
            End Get
            Set(ByVal value As MaskEnum)
                _grid.ColumnInfos(_index).FormatKind = CByte(value)
            End Set
        End Property

        Public Property DecimalLength As Integer
            Get
                Return _grid.ColumnInfos(_index).DecimalPlaces
            End Get
            Set(ByVal value As Integer)
                ' CShort limits the value to -32768..32767. Anything outside that range throws
                ' OverflowException.
                _grid.ColumnInfos(_index).DecimalPlaces = CShort(value)
            End Set
        End Property

        ''' <summary>0 means no limit.</summary>
        Public WriteOnly Property MaxLength As Integer
            Set(ByVal value As Integer)
                ' CByte limits the value to 0..255. A larger or negative value throws
                ' OverflowException.
                _grid.ColumnInfos(_index).MaxLength = CByte(value)
            End Set
        End Property

        Public ReadOnly Property BarcodeType As BarcodeTypeEnum
            Get
                Return CType(_grid.ColumnInfos(_index).BarcodeType, BarcodeTypeEnum)
            End Get
        End Property

        Public ReadOnly Property FormatString As String
            Get
                Return _grid.ColumnFormat(_index)
            End Get
        End Property

        Public WriteOnly Property Locked As Boolean
            Set(ByVal value As Boolean)
                SetFlag(16, value)
            End Set
        End Property

        ''' <summary>A column that is no tab stop is skipped when moving between cells.</summary>
        Public WriteOnly Property TabStop As Boolean
            Set(ByVal value As Boolean)
                ' The flag is stored inverted: TabStop False sets value 32, and TabStop True
                ' clears it.
                SetFlag(32, Not value)
            End Set
        End Property

        Public WriteOnly Property UserSortIndicator As SortIndicatorEnum
            Set(ByVal value As SortIndicatorEnum)
                ' Mask 63 keeps the alignment and the 16 and 32 flags. The indicator times 64
                ' fills the top two bits, so 1 gives 64, 2 gives 128 and 3 gives 192. Values above
                ' 3 overflow CByte.
                _grid.ColumnInfos(_index).Alignment = CByte((_grid.ColumnInfos(_index).Alignment And 63) Or (value * 64))
                _grid.RefreshLayout()
            End Set
        End Property

        Private Sub SetFlag(ByVal bit As Integer, ByVal value As Boolean)
            ' Example: alignment byte 2 with Locked set to True becomes 18, and setting it to
            ' False on 18 gives 2 again. Other bits stay as they were.
            _grid.ColumnInfos(_index).Alignment = CByte(If(value, _grid.ColumnInfos(_index).Alignment Or bit, _grid.ColumnInfos(_index).Alignment And Not bit))
        End Sub

        ''' <summary>Sorts the rows by this column; a grid with merged cells or charts in its data rows stays unsorted.</summary>
        Public Sub Sort(ByVal order As SortEnum)
            _grid.SortColumn(_index, order)
        End Sub
    End Class
End Namespace
