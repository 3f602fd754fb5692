Namespace SelraVex
    ''' <summary>
    ''' The outline shown in the grid (Grid.Tree). Every node is a grid row: the nodes follow one
    ''' another from Row down in outline order, and a collapsed node hides its descendants' rows.
    ''' Grid.AddItem(level, text, imageKey) appends the nodes; their text fills the row from Col on.
    ''' </summary>
    Public Class Tree
        Private ReadOnly _grid As Grid
        Private ReadOnly _root As Node

        ''' <summary>Kept for the callers; the engine draws no tree images or lines.</summary>
        Public Property ShowImages As Boolean = True
        Public Property ShowLines As Boolean

        ''' <summary>The row of the first node and the column that holds the node text.</summary>
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer

        Friend Sub New(ByVal grid As Grid)
            _grid = grid
            _root = New Node(Me, Nothing, "")
        End Sub

        Friend ReadOnly Property Grid As Grid
            Get
                Return _grid
            End Get
        End Property

        ''' <summary>The node in the active cell's row, or Nothing.</summary>
        Public ReadOnly Property SelectedNode As Node
            Get
                Return _root.FindRow(_grid.ActiveCell.Row)
            End Get
        End Property

        ''' <summary>The new node goes under the last node of a lower level, one level below it.</summary>
        Friend Sub AddItem(ByVal level As Integer, ByVal text As String, ByVal imageKey As String)
            If _root.Nodes.Count = 0 Then
                _Row = _grid.Rows
                _Col = _grid.FixedCols
            End If
            Dim parent As Node = _root
            Do While parent.Nodes.Count > 0 AndAlso parent.Nodes.Items(parent.Nodes.Count - 1).Level < level
                parent = parent.Nodes.Items(parent.Nodes.Count - 1)
            Loop
            parent.Nodes.Insert(parent.Nodes.Count, imageKey)
            _grid.PutTexts(parent.Nodes.Items(parent.Nodes.Count - 1).RowIndex, _Col, text)
        End Sub

        ''' <summary>Shows the rows of node's descendants as far as their ancestors are expanded, or hides them all.</summary>
        Friend Sub ShowChildren(ByVal node As Node, ByVal show As Boolean)
            For Each child As Node In node.Nodes.Items
                _grid.RowInfos(child.RowIndex).Visible = show
                ShowChildren(child, show AndAlso child.Expanded)
            Next
        End Sub
    End Class
End Namespace
