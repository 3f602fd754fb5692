Namespace SelraVex
    ''' <summary>The children of a tree node, in row order.</summary>
    Public Class Nodes
        Private ReadOnly _owner As Node

        Friend ReadOnly Items As New List(Of Node)

        Friend Sub New(ByVal owner As Node)
            _owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>Appends count empty child nodes showing the image imageKey.</summary>
        Public Sub Add(ByVal count As Integer, ByVal imageKey As String)
            For i As Integer = 1 To count
                Insert(Items.Count, imageKey)
            Next
        End Sub

        ''' <summary>Inserts an empty child node at index (from 0), with a new grid row for it.</summary>
        Public Sub Insert(ByVal index As Integer, ByVal imageKey As String)
            Dim row As Integer = If(index < Items.Count, Items(index).RowIndex, _owner.RowIndex + _owner.RowCount)
            Items.Insert(index, New Node(_owner.Tree, _owner, imageKey))
            _owner.Tree.Grid.InsertRows(row, 1)
            _owner.Tree.Grid.RowInfos(row).Visible = _owner.ChildrenShown
        End Sub
    End Class
End Namespace
