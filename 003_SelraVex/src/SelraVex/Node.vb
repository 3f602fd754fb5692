Namespace SelraVex
    ''' <summary>One outline node of the grid's Tree; it owns one grid row, and its descendants the rows right below.</summary>
    Public Class Node
        Private ReadOnly _tree As Tree
        Private ReadOnly _parent As Node
        Private ReadOnly _imageKey As String
        Private ReadOnly _nodes As Nodes
        Private _expanded As Boolean = True

        Friend Sub New(ByVal tree As Tree, ByVal parent As Node, ByVal imageKey As String)
            _tree = tree
            _parent = parent
            _imageKey = imageKey
            _nodes = New Nodes(Me)
        End Sub

        Friend ReadOnly Property Tree As Tree
            Get
                Return _tree
            End Get
        End Property

        ''' <summary>Nothing for a level-0 node.</summary>
        Public ReadOnly Property Parent As Node
            Get
                Return If(_parent Is Nothing OrElse _parent._parent Is Nothing, Nothing, _parent)
            End Get
        End Property

        Public ReadOnly Property Nodes As Nodes
            Get
                Return _nodes
            End Get
        End Property

        Public ReadOnly Property Expanded As Boolean
            Get
                Return _expanded
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return If(_parent Is Nothing, -1, _parent.Level + 1)
            End Get
        End Property

        ''' <summary>The position among its siblings, from 0.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return _parent.Nodes.Items.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property ImageKey As String
            Get
                Return _imageKey
            End Get
        End Property

        ''' <summary>Whether a later sibling follows this node.</summary>
        Friend ReadOnly Property HasNextSibling As Boolean
            Get
                Return Index < _parent.Nodes.Count - 1
            End Get
        End Property

        ''' <summary>The grid row of this node: its parent's row, plus one, plus the rows of the earlier siblings' subtrees.</summary>
        Friend ReadOnly Property RowIndex As Integer
            Get
                If _parent Is Nothing Then Return _tree.Row - 1
                Dim result As Integer = _parent.RowIndex + 1
                For Each sibling As Node In _parent.Nodes.Items
                    If sibling Is Me Then Exit For
                    result += sibling.RowCount
                Next
                Return result
            End Get
        End Property

        ''' <summary>The rows of this node and all its descendants, shown or hidden.</summary>
        Friend ReadOnly Property RowCount As Integer
            Get
                Dim result As Integer = 1
                For Each child As Node In _nodes.Items
                    result += child.RowCount
                Next
                Return result
            End Get
        End Property

        ''' <summary>Whether the children's rows are shown: this node is expanded and its own row is shown.</summary>
        Friend ReadOnly Property ChildrenShown As Boolean
            Get
                Return _expanded AndAlso (_parent Is Nothing OrElse _tree.Grid.RowInfos(RowIndex).Visible)
            End Get
        End Property

        Friend Function FindRow(ByVal row As Integer) As Node
            If _parent IsNot Nothing AndAlso RowIndex = row Then Return Me
            For Each child As Node In _nodes.Items
                Dim found As Node = child.FindRow(row)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Public Sub Expand()
            _expanded = True
            _tree.ShowChildren(Me, ChildrenShown)
            _tree.Grid.RefreshLayout()
        End Sub

        Public Sub ExpandAll()
            For Each child As Node In _nodes.Items
                child.ExpandAll()
            Next
            Expand()
        End Sub

        Public Sub Collapse()
            _expanded = False
            _tree.ShowChildren(Me, False)
            _tree.Grid.RefreshLayout()
        End Sub

        ''' <summary>Removes the node with its descendants and their rows.</summary>
        Public Sub Remove()
            _tree.Grid.DeleteRows(RowIndex, RowIndex + RowCount - 1, False)
            _parent.Nodes.Items.Remove(Me)
        End Sub
    End Class
End Namespace
