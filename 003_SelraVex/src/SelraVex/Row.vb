Namespace SelraVex
    ''' <summary>A row's settings (Grid.Row), kept in the engine's row record.</summary>
    Public Class Row
        Private ReadOnly _grid As Grid
        Private ReadOnly _index As Integer

        Friend Sub New(ByVal grid As Grid, ByVal index As Integer)
            _grid = grid
            _index = index
        End Sub

        Public Property Visible As Boolean
            Get
                Return _grid.RowInfos(_index).Visible
            End Get
            Set(ByVal value As Boolean)
                _grid.RowInfos(_index).Visible = value
                _grid.RefreshLayout()
                ' The rows below move: an open editor is placed again over its cell.
                If _grid.EditorVisible Then _grid.ActivateEditor()
            End Set
        End Property

        ''' <summary>-1 is the grid's DefaultRowHeight.</summary>
        Public Property Height As Integer
            Get
                Return _grid.RowInfos(_index).RowHeight
            End Get
            Set(ByVal value As Integer)
                _grid.RowInfos(_index).RowHeight = CShort(value)
                _grid.RefreshLayout()
            End Set
        End Property

        Public WriteOnly Property Locked As Boolean
            Set(ByVal value As Boolean)
                _grid.RowInfos(_index).Locked = value
            End Set
        End Property

        Public Sub SelectCells()
            _grid.Range(_index, _grid.FixedCols, _index, _grid.Cols - 1).SelectCells()
        End Sub
    End Class
End Namespace
