Namespace SelraVex
    ''' <summary>
    ''' One cell of the grid (Grid.Cell, ActiveCell, HitTest). Every read goes to the engine at the
    ''' time it is made; a cell covered by a merge reads and writes the merge's first cell.
    ''' </summary>
    Public Class Cell
        ''' <summary>
        ''' The grid reference and position are fixed when the object is made, and nothing in this
        ''' class changes them; every property below reads or writes through _grid at these
        ''' coordinates.
        ''' </summary>
        Private ReadOnly _grid As Grid
        Private ReadOnly _row, _col As Integer

        Friend Sub New(ByVal grid As Grid, ByVal row As Integer, ByVal col As Integer)
            _grid = grid
            _row = row
            _col = col
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return _col
            End Get
        End Property

        ''' <summary>
        ''' A new one-cell Range is built on each use, so the setters routed through Self apply the
        ''' same code that Range applies to larger areas. Comment, Tag, BarcodeType and FontSize
        ''' instead go straight to EditCells or EditFonts.
        ''' </summary>
        Private ReadOnly Property Self As Range
            Get
                Return _grid.Range(_row, _col, _row, _col)
            End Get
        End Property

        ''' <summary>Setting it raises CellChanging and CellChange when the text changes.</summary>
        Public Property Text As String
            Get
                ' Text returns the stored Formula field, not the shown text. For an image cell
                ' this is the image key, because ImageKey reads the same field.
                Return _grid.ReadCell(_row, _col).Formula
            End Get
            Set(ByVal value As String)
                ' WriteText takes the new text and the position; the change events named in the
                ' summary come from there, not from this class.
                _grid.WriteText(_row, _col, value)
            End Set
        End Property

        Public ReadOnly Property DisplayText As String
            Get
                Return _grid.ReadCell(_row, _col).DisplayText
            End Get
        End Property

        ''' <summary>A database null in a bound cell.</summary>
        Public ReadOnly Property IsNull As Boolean
            Get
                ' Flags packs several things: the low four bits hold the cell type, bit 16 marks a
                ' null and bit 64 marks an image. For example, Flags = 83 (64 + 16 + 3) reads as
                ' type 3, null, with an image.
                Return (_grid.ReadCell(_row, _col).Flags And 16) <> 0
            End Get
        End Property

        Public ReadOnly Property IntegerValue As Integer
            Get
                ' Val reads only the leading number and stops at the first character it cannot
                ' use, so "12abc" gives 12 and "" gives 0. CInt then rounds half to even, so "2.5"
                ' gives 2, and it throws OverflowException for values outside the Integer range.
                Return CInt(Val(Text))
            End Get
        End Property

        Public ReadOnly Property LongValue As Long
            Get
                Return CLng(Val(Text))
            End Get
        End Property

        Public ReadOnly Property SingleValue As Single
            Get
                Return CSng(Val(Text))
            End Get
        End Property

        Public ReadOnly Property DoubleValue As Double
            Get
                Return Val(Text)
            End Get
        End Property

        ''' <summary>True for a ticked check box text (Grid.IsTicked).</summary>
        Public ReadOnly Property BooleanValue As Boolean
            Get
                ' Grid.IsTicked is a shared test on the text alone, so any cell's text can be
                ' checked, whatever its type.
                Return Grid.IsTicked(Text)
            End Get
        End Property

        Public Property Comment As String
            Get
                Return _grid.ReadCell(_row, _col).Comment
            End Get
            Set(ByVal value As String)
                ' Comment, Tag and BarcodeType each edit a one-cell area through a lambda that
                ' sets one field of CellInfo, leaving its other fields untouched.
                _grid.EditCells(_row, _col, _row, _col, Sub(ByRef cell As CellInfo) cell.Comment = value)
            End Set
        End Property

        Public Property Tag As String
            Get
                Return _grid.ReadCell(_row, _col).Tag
            End Get
            Set(ByVal value As String)
                _grid.EditCells(_row, _col, _row, _col, Sub(ByRef cell As CellInfo) cell.Tag = value)
            End Set
        End Property

        Public Property CellType As CellTypeEnum
            Get
                ' Masking with 15 keeps the cell type within 0 to 15, apart from the null and
                ' image bits.
                Return CType(_grid.ReadCell(_row, _col).Flags And 15, CellTypeEnum)
            End Get
            Set(ByVal value As CellTypeEnum)
                Self.CellType = value
            End Set
        End Property

        Public Property BarcodeType As BarcodeTypeEnum
            Get
                Return CType(_grid.ReadCell(_row, _col).BarcodeType, BarcodeTypeEnum)
            End Get
            Set(ByVal value As BarcodeTypeEnum)
                _grid.EditCells(_row, _col, _row, _col, Sub(ByRef cell As CellInfo) cell.BarcodeType = CByte(value))
            End Set
        End Property

        ''' <summary>The key of the image the cell shows, or "" when it shows none.</summary>
        Public ReadOnly Property ImageKey As String
            Get
                Dim cell As CellInfo = _grid.ReadCell(_row, _col)
                ' The key is returned only when bit 64 is set; otherwise Formula holds ordinary
                ' text and "" is returned.
                Return If((cell.Flags And 64) <> 0, cell.Formula, "")
            End Get
        End Property

        Public Sub SetImage(ByVal key As String)
            _grid.WriteImage(_row, _col, key)
        End Sub

        Public Property Alignment As AlignmentEnum
            Get
                ' BoxLeft shares its bits: the low four hold the alignment, passed through
                ' Grid.SwapAlignment before the cast, and bit 64 holds the wrap flag read by
                ' WrapText.
                Return CType(Grid.SwapAlignment(_grid.ReadStyle(_row, _col).BoxLeft And 15), AlignmentEnum)
            End Get
            Set(ByVal value As AlignmentEnum)
                Self.Alignment = value
            End Set
        End Property

        Public Property Mask As MaskEnum
            Get
                ' Only the low three bits of BoxBottom hold the mask, so it ranges from 0 to 7.
                Return CType(_grid.ReadStyle(_row, _col).BoxBottom And 7, MaskEnum)
            End Get
            Set(ByVal value As MaskEnum)
                Self.Mask = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _grid.ReadStyle(_row, _col).BoxBackColor
            End Get
            Set(ByVal value As Color)
                Self.ForeColor = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _grid.ReadBackColor(_row, _col)
            End Get
            Set(ByVal value As Color)
                Self.BackColor = value
            End Set
        End Property

        Public Property Font As Font
            Get
                Return _grid.ReadFont(_row, _col)
            End Get
            Set(ByVal value As Font)
                Self.Font = value
            End Set
        End Property

        Public WriteOnly Property FontBold As Boolean
            Set(ByVal value As Boolean)
                Self.FontBold = value
            End Set
        End Property

        Public WriteOnly Property FontSize As Single
            Set(ByVal value As Single)
                ' Each affected font is replaced by one with the same family and style and the new
                ' size; for example, a bold 10-point font becomes a bold 14-point font when value
                ' is 14.
                _grid.EditFonts(_row, _col, _row, _col, Function(f) New Font(f.FontFamily, value, f.Style))
            End Set
        End Property

        Public WriteOnly Property Locked As Boolean
            Set(ByVal value As Boolean)
                Self.Locked = value
            End Set
        End Property

        Public Property WrapText As Boolean
            Get
                Return (_grid.ReadStyle(_row, _col).BoxLeft And 64) <> 0
            End Get
            Set(ByVal value As Boolean)
                Self.WrapText = value
            End Set
        End Property

        ''' <summary>BoxRight bit 16 draws the text turned, through GDI+.</summary>
        Public ReadOnly Property Orientation As TextOrientationEnum
            Get
                Return If((_grid.ReadStyle(_row, _col).BoxRight And 16) <> 0, TextOrientationEnum.Vertical, TextOrientationEnum.Horizontal)
            End Get
        End Property

        ''' <summary>The line style of one side or diagonal (EdgeEnum Left, Right, Top, Bottom, DiagonalUp, DiagonalDown).</summary>
        Public Property Border(ByVal edge As EdgeEnum) As LineStyleEnum
            Get
                Dim style As CellStyle2 = _grid.ReadStyle(_row, _col)
                Select Case edge
                    Case EdgeEnum.Left, EdgeEnum.Right, EdgeEnum.Top, EdgeEnum.Bottom
                        ' BoxTop holds four 2-bit line styles, one per side. The shift is twice
                        ' the base-2 logarithm of the edge value: for an edge whose value is 4,
                        ' Math.Log gives 2, so the style is read from bits 4 and 5. This only
                        ' lands on a whole 2-bit field when the value is a power of two.
                        Return CType((style.BoxTop >> CInt(2 * Math.Log(edge, 2))) And 3, LineStyleEnum)
                    Case EdgeEnum.DiagonalUp
                        ' The two diagonals use bits 0-1 and 2-3 of BoxRight, next to the bit-16
                        ' orientation flag.
                        Return CType(style.BoxRight And 3, LineStyleEnum)
                    Case EdgeEnum.DiagonalDown
                        Return CType((style.BoxRight >> 2) And 3, LineStyleEnum)
                End Select
                ' Any edge value not matched above reads as no line.
                Return LineStyleEnum.None
            End Get
            Set(ByVal value As LineStyleEnum)
                Self.Borders(edge) = value
            End Set
        End Property

        ''' <summary>Makes the cell the active one, raising LeaveCell and LeaveRow as a move does.</summary>
        Public Sub SetFocus()
            _grid.TryMoveCell(_row, _col, True)
        End Sub

        Public Sub EnsureVisible()
            _grid.ScrollToCell(_row, _col)
        End Sub

        Public Sub Refresh()
            _grid.RepaintCell(_row, _col)
        End Sub
    End Class
End Namespace
