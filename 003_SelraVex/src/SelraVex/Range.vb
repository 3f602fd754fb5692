Namespace SelraVex
    ''' <summary>
    ''' A block of cells (Grid.Range, Grid.Selection). Its bounds are kept in order whichever corner
    ''' they were given from. Format setters skip the cells a merge covers.
    ''' </summary>
    Public Class Range
        Private ReadOnly _grid As Grid
        Private ReadOnly _row1, _col1, _row2, _col2 As Integer

        Friend Sub New(ByVal grid As Grid, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            _grid = grid
            _row1 = Math.Min(row1, row2)
            _row2 = Math.Max(row1, row2)
            _col1 = Math.Min(col1, col2)
            _col2 = Math.Max(col1, col2)
        End Sub

        Public ReadOnly Property FirstRow As Integer
            Get
                Return _row1
            End Get
        End Property

        Public ReadOnly Property LastRow As Integer
            Get
                Return _row2
            End Get
        End Property

        Public ReadOnly Property FirstCol As Integer
            Get
                Return _col1
            End Get
        End Property

        Public ReadOnly Property LastCol As Integer
            Get
                Return _col2
            End Get
        End Property

        Public WriteOnly Property Alignment As AlignmentEnum
            Set(ByVal value As AlignmentEnum)
                _grid.EditStyles(_row1, _col1, _row2, _col2, Sub(ByRef s As CellStyle2, r As Integer, c As Integer) s.BoxLeft = CByte((s.BoxLeft And &HF0) Or Grid.SwapAlignment(value)))
            End Set
        End Property

        ''' <summary>The style keeps the fill in BoxForeColor, marked by BoxLeft bit 32, and the text colour in BoxBackColor.</summary>
        Public WriteOnly Property BackColor As Color
            Set(ByVal value As Color)
                _grid.EditStyles(_row1, _col1, _row2, _col2,
                    Sub(ByRef s As CellStyle2, r As Integer, c As Integer)
                        s.BoxForeColor = value
                        s.BoxLeft = CByte(s.BoxLeft Or 32)
                    End Sub)
            End Set
        End Property

        Public WriteOnly Property ForeColor As Color
            Set(ByVal value As Color)
                _grid.EditStyles(_row1, _col1, _row2, _col2, Sub(ByRef s As CellStyle2, r As Integer, c As Integer) s.BoxBackColor = value)
            End Set
        End Property

        Public WriteOnly Property Locked As Boolean
            Set(ByVal value As Boolean)
                SetStyleFlag(16, value)
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(ByVal value As Boolean)
                SetStyleFlag(64, value)
            End Set
        End Property

        ''' <summary>BoxLeft bit 128 marks a cell left out of the printout.</summary>
        Public WriteOnly Property Printable As Boolean
            Set(ByVal value As Boolean)
                SetStyleFlag(128, Not value)
            End Set
        End Property

        Private Sub SetStyleFlag(ByVal bit As Integer, ByVal value As Boolean)
            _grid.EditStyles(_row1, _col1, _row2, _col2, Sub(ByRef s As CellStyle2, r As Integer, c As Integer) s.BoxLeft = CByte(If(value, s.BoxLeft Or bit, s.BoxLeft And Not bit)))
        End Sub

        ''' <summary>BoxBottom's low three bits hold the mask; 0 takes the column's.</summary>
        Public WriteOnly Property Mask As MaskEnum
            Set(ByVal value As MaskEnum)
                _grid.EditStyles(_row1, _col1, _row2, _col2, Sub(ByRef s As CellStyle2, r As Integer, c As Integer) s.BoxBottom = CByte((s.BoxBottom And &HF8) Or value))
            End Set
        End Property

        ''' <summary>
        ''' Edges may be combined. Outer edges go to the cells on that side, inside edges to both
        ''' cells that share a line. BoxTop packs left, right, top and bottom in bits 0-1, 2-3,
        ''' 4-5 and 6-7; BoxRight the two diagonals in bits 0-1 and 2-3.
        ''' </summary>
        Public WriteOnly Property Borders(ByVal edge As EdgeEnum) As LineStyleEnum
            Set(ByVal value As LineStyleEnum)
                _grid.EditStyles(_row1, _col1, _row2, _col2,
                    Sub(ByRef s As CellStyle2, r As Integer, c As Integer)
                        If (edge And EdgeEnum.Left) <> 0 AndAlso c = _col1 OrElse (edge And EdgeEnum.InsideVertical) <> 0 AndAlso c > _col1 Then s.BoxTop = Grid.SetBits(s.BoxTop, 0, value)
                        If (edge And EdgeEnum.Right) <> 0 AndAlso c = _col2 OrElse (edge And EdgeEnum.InsideVertical) <> 0 AndAlso c < _col2 Then s.BoxTop = Grid.SetBits(s.BoxTop, 2, value)
                        If (edge And EdgeEnum.Top) <> 0 AndAlso r = _row1 OrElse (edge And EdgeEnum.InsideHorizontal) <> 0 AndAlso r > _row1 Then s.BoxTop = Grid.SetBits(s.BoxTop, 4, value)
                        If (edge And EdgeEnum.Bottom) <> 0 AndAlso r = _row2 OrElse (edge And EdgeEnum.InsideHorizontal) <> 0 AndAlso r < _row2 Then s.BoxTop = Grid.SetBits(s.BoxTop, 6, value)
                        If (edge And EdgeEnum.DiagonalUp) <> 0 Then s.BoxRight = Grid.SetBits(s.BoxRight, 0, value)
                        If (edge And EdgeEnum.DiagonalDown) <> 0 Then s.BoxRight = Grid.SetBits(s.BoxRight, 2, value)
                    End Sub)
            End Set
        End Property

        Public WriteOnly Property Font As Font
            Set(ByVal value As Font)
                _grid.EditFonts(_row1, _col1, _row2, _col2, Function(f) value)
            End Set
        End Property

        Public WriteOnly Property FontBold As Boolean
            Set(ByVal value As Boolean)
                _grid.EditFonts(_row1, _col1, _row2, _col2, Function(f) New Font(f, If(value, f.Style Or FontStyle.Bold, f.Style And Not FontStyle.Bold)))
            End Set
        End Property

        ''' <summary>The low four bits of the cell's flags; DefaultType (6) takes the column's type.</summary>
        Public WriteOnly Property CellType As CellTypeEnum
            Set(ByVal value As CellTypeEnum)
                _grid.EditCells(_row1, _col1, _row2, _col2, Sub(ByRef cell As CellInfo) cell.Flags = CByte((cell.Flags And &HF0) Or value))
            End Set
        End Property

        Public Sub Merge()
            _grid.MergeRange(_row1, _col1, _row2, _col2, True)
        End Sub

        ''' <summary>False undoes the merges inside the range.</summary>
        Public WriteOnly Property MergeCells As Boolean
            Set(ByVal value As Boolean)
                _grid.MergeRange(_row1, _col1, _row2, _col2, value)
            End Set
        End Property

        Public Sub SelectCells()
            _grid.MoveCell(_row1, _col1, _row2, _col2, _row1, _col1)
        End Sub

        ''' <summary>Puts the texts on the clipboard, joined by the cell and row separators that the grid's paste splits them on.</summary>
        Public Sub CopyData()
            Dim lines As New List(Of String)
            For r As Integer = _row1 To _row2
                Dim fields As New List(Of String)
                For c As Integer = _col1 To _col2
                    fields.Add(_grid.ReadCell(r, c).Formula)
                Next
                lines.Add(String.Join(StringTable.GetString(27740), fields))
            Next
            Clipboard.SetDataObject(String.Join(StringTable.GetString(27732), lines), True)
        End Sub

        Public Sub CutData()
            CopyData()
            ClearText()
        End Sub

        Public Sub PasteData()
            _grid.PasteRange(_row1, _col1)
        End Sub

        Public Sub ClearText()
            _grid.EditCells(_row1, _col1, _row2, _col2, Sub(ByRef cell As CellInfo) cell.Formula = "")
        End Sub

        Public Sub ClearFormat()
            _grid.EditCells(_row1, _col1, _row2, _col2,
                Sub(ByRef cell As CellInfo)
                    cell.StyleIndex = 0
                    cell.FontIndex = 0
                End Sub)
        End Sub

        Public Sub ClearAll()
            _grid.ClearRange(_row1, _col1, _row2, _col2)
        End Sub

        ''' <summary>Inserts as many empty rows as the range has, above it.</summary>
        Public Sub InsertRows()
            _grid.InsertRows(_row1, _row2 - _row1 + 1)
        End Sub

        Public Sub InsertCols()
            _grid.InsertCols(_col1, _col2 - _col1 + 1)
        End Sub

        ''' <summary>Deletes the range's rows, from the bound list too.</summary>
        Public Sub DeleteByRow()
            _grid.DeleteRows(_row1, _row2, True)
        End Sub

        Public Sub DeleteByCol()
            _grid.DeleteCols(_col1, _col2)
        End Sub
    End Class
End Namespace
