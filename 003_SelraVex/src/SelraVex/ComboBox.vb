Namespace SelraVex
    ''' <summary>The drop-down list of combo cells (Grid.ComboBox(col)), over the grid's ComboEditor.</summary>
    Public Class ComboBox
        ''' <summary>
        ''' Every member forwards to this editor, so the wrapper holds no state of its own.
        ''' </summary>
        Private ReadOnly _editor As Controls.ComboEditor

        Friend Sub New(ByVal editor As Controls.ComboEditor)
            _editor = editor
        End Sub

        Public ReadOnly Property Items As ListBox.ObjectCollection
            Get
                ' This is the list box's own item collection, so adding or removing items here
                ' changes the drop-down directly.
                Return _editor.GetItems()
            End Get
        End Property

        ''' <summary>The first item from start on whose text equals text (exact) or begins with it, ignoring case; -1 if none.</summary>
        Public Function FindItem(ByVal text As String, ByVal start As Integer, ByVal exact As Boolean) As Integer
            ' A negative start is treated as 0. A start past the last item returns -1 without
            ' comparing anything.
            For i As Integer = Math.Max(start, 0) To Items.Count - 1
                Dim itemText As String = _editor.GetItemText(i)
                ' A non-exact search compares only the first Len(text) characters: "ab" matches
                ' "Abc" but not "Xab". An exact search for "abc" matches "ABC".
                If String.Compare(If(exact, itemText, Strings.Left(itemText, Len(text))), text, True) = 0 Then Return i
            Next
            Return -1
        End Function

        ''' <summary>A locked list takes no typing; its text comes from the list only.</summary>
        Public Property Locked As Boolean
            Get
                Return _editor.Locked
            End Get
            Set(ByVal value As Boolean)
                ' Makes the editor's text box read-only.
                _editor.Locked = value
            End Set
        End Property

        Public Property AutoComplete As Boolean
            Get
                Return _editor.AutoComplete
            End Get
            Set(ByVal value As Boolean)
                _editor.AutoComplete = value
            End Set
        End Property

        Public WriteOnly Property DropDownFont As Font
            Set(ByVal value As Font)
                ' Changes only the list's font. The text box keeps its own font.
                _editor.SetListFont(value)
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _editor.DataSource
            End Get
            Set(ByVal value As Object)
                ' The editor's list has its own BindingContext, so a DataSource binds even though
                ' the list is hosted outside a form.
                _editor.DataSource = value
            End Set
        End Property
        Public Property Value As Object
            Get
                Return _editor.Value
            End Get
            Set(ByVal value As Object)
                ' The editor selects the item whose ValueMember value matches, and when one is
                ' selected, it shows that item's text.
                _editor.Value = value
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _editor.ValueMember
            End Get
            Set(ByVal value As String)
                _editor.ValueMember = value
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _editor.DisplayMember
            End Get
            Set(ByVal value As String)
                _editor.DisplayMember = value
            End Set
        End Property

        Public Property ToolStripDropDown As ToolStripDropDown
            Get
                Return _editor.ToolStripDropDown
            End Get
            Set(ByVal value As ToolStripDropDown)
                ' While this is set, the editor's button opens this drop-down in place of the item
                ' list.
                _editor.ToolStripDropDown = value
            End Set
        End Property
    End Class
End Namespace
