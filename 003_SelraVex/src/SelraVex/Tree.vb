Namespace SelraVex
    ''' <summary>
    ''' The outline shown in the grid (Grid.Tree). Every node is a grid row: the nodes follow one
    ''' another from Row down in outline order, and a collapsed node hides its descendants' rows.
    ''' Grid.AddItem(level, text, imageKey) appends the nodes; their text fills the row from Col on.
    ''' </summary>
    Public Class Tree
        Private ReadOnly _grid As Grid
        Private ReadOnly _root As Node

        ''' <summary>Whether the tree column shows each node's image and the outline's lines (DrawNode).</summary>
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

        ''' <summary>
        ''' Draws the outline in the tree column's cell of row on hdc, bounds being the cell: with ShowLines the
        ''' dotted lines, in the grid colour, from the node to its parent's line, down to its shown children and
        ''' from its ancestors to their later siblings; with ShowImages the node's image, centred on the row.
        ''' Each level takes Indent pixels. Returns how far right of the cell's left edge the node's text
        ''' starts; 0 for a row with no node.
        ''' </summary>
        Friend Function DrawNode(ByVal hdc As Integer, ByVal row As Integer, ByVal bounds As NativeInterop.NativeMethods.Rect) As Integer
            Const Indent As Integer = 16
            Dim node As Node = _root.FindRow(row), picture As Bitmap = Nothing
            If node Is Nothing Then Return 0
            Dim x As Integer = bounds.Left + node.Level * Indent, middle As Integer = (bounds.Top + bounds.Bottom) \ 2
            If ShowLines Then
                Dim colour As Integer = ColorTranslator.ToWin32(_grid.GridColor)
                Dim n As Node = node
                If node.Expanded AndAlso node.Nodes.Count > 0 Then
                    Rendering.GridHelpers.DrawLine(hdc, x + Indent \ 2, middle, x + Indent \ 2, bounds.Bottom, colour, 1, 2, True)
                End If
                Do While n.Level > 0
                    ' Level k's line runs down the middle of the indent of level k - 1; pen style 2 is PS_DOT.
                    Dim lineX As Integer = bounds.Left + (n.Level - 1) * Indent + Indent \ 2
                    If n Is node Then
                        Rendering.GridHelpers.DrawLine(hdc, lineX, bounds.Top, lineX, If(n.HasNextSibling, bounds.Bottom, middle), colour, 1, 2, True)
                        Rendering.GridHelpers.DrawLine(hdc, lineX, middle, x, middle, colour, 1, 2, True)
                    ElseIf n.HasNextSibling Then
                        Rendering.GridHelpers.DrawLine(hdc, lineX, bounds.Top, lineX, bounds.Bottom, colour, 1, 2, True)
                    End If
                    n = n.Parent
                Loop
            End If
            If ShowImages Then
                ' A key that is not in the image list draws no image, as in a picture cell.
                Try
                    picture = _grid.Images.Item(node.ImageKey).Picture
                Catch ex As Exception
                End Try
            End If
            If picture IsNot Nothing Then
                Rendering.GridHelpers.DrawBitmapToDc(hdc, x, middle - picture.Height \ 2, picture.Width, picture.Height, picture, &HCC0020)
                x += picture.Width + 2
            End If
            Return x - bounds.Left
        End Function

        ''' <summary>Shows the rows of node's descendants as far as their ancestors are expanded, or hides them all.</summary>
        Friend Sub ShowChildren(ByVal node As Node, ByVal show As Boolean)
            For Each child As Node In node.Nodes.Items
                _grid.RowInfos(child.RowIndex).Visible = show
                ShowChildren(child, show AndAlso child.Expanded)
            Next
        End Sub
    End Class
End Namespace
