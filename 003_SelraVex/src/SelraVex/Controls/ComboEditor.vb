Namespace SelraVex.Controls
    ''' <summary>
    ''' The grid's drop-down list editor: a text box with a button that drops down the item list.
    ''' Choosing an item (click or Enter) puts its text in the text box; F4 or Alt+Down also opens
    ''' the list. Col is the grid column the editor belongs to (0 = the shared editor).
    ''' </summary>
    Public Class ComboEditor
        Inherits UserControl

        Private WithEvents _text As New TextBox With {.BorderStyle = System.Windows.Forms.BorderStyle.None, .AutoSize = False}
        Private WithEvents _button As New Button With {.TabStop = False}
        Private WithEvents _list As New ListBox With {.BorderStyle = System.Windows.Forms.BorderStyle.None, .IntegralHeight = False}
        Private ReadOnly _dropDown As New ToolStripDropDown With {.Padding = Padding.Empty}
        Private _showButton As Boolean = True
        Private _typed As Boolean
        Private _dateTimeMask As String

        Public Property Col As Integer
        Public Property AutoComplete As Boolean
        Public Property DecimalLength As Integer
        Public Property DropdownListWidth As Integer
        Public Property EnableTabKey As Boolean
        Public Property EnableVisualStyles As Boolean
        Public Property Images As Images
        Public Property ListRows As Integer = 8
        Public Property Mask As MaskEnum
        Public Property SearchMode As SearchModeEnum
        ''' <summary>A drop-down of the caller's own, which the button shows instead of the item list.</summary>
        Public Property ToolStripDropDown As ToolStripDropDown

        Public Sub New()
            ' The list binds its DataSource by itself, as it has no form to lend it one.
            _list.BindingContext = New BindingContext()
            _dropDown.Items.Add(New ToolStripControlHost(_list) With {.Padding = Padding.Empty, .Margin = Padding.Empty, .AutoSize = False})
            Me.Controls.AddRange(New Control() {_text, _button})
        End Sub

        Public Overrides Property Text As String
            Get
                Return _text.Text
            End Get
            Set(ByVal value As String)
                _typed = False
                _text.Text = value
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _list.DataSource
            End Get
            Set(ByVal value As Object)
                _list.DataSource = value
            End Set
        End Property

        ''' <summary>A locked editor takes no typing; the text comes from the list only.</summary>
        Public Property ValueMember As String
            Get
                Return _list.ValueMember
            End Get
            Set(ByVal value As String)
                _list.ValueMember = value
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _list.DisplayMember
            End Get
            Set(ByVal value As String)
                _list.DisplayMember = value
            End Set
        End Property

        ''' <summary>The chosen item's ValueMember value; setting it chooses that item and shows its text.</summary>
        Public Property Value As Object
            Get
                Return _list.SelectedValue
            End Get
            Set(ByVal value As Object)
                _list.SelectedValue = value
                If _list.SelectedIndex >= 0 Then Text = _list.GetItemText(_list.SelectedItem)
            End Set
        End Property

        ''' <summary>With a ValueMember: the display text of the item whose value is text (toDisplay), or the value
        ''' of the item shown as text; text itself when no item matches.</summary>
        Public Function MapItem(ByVal text As String, ByVal toDisplay As Boolean) As String
            If ValueMember = "" Then Return text
            For Each item As Object In _list.Items
                Dim value As String = CStr(System.ComponentModel.TypeDescriptor.GetProperties(item)(ValueMember).GetValue(item))
                If toDisplay AndAlso value = text Then Return _list.GetItemText(item)
                If Not toDisplay AndAlso _list.GetItemText(item) = text Then Return value
            Next
            Return text
        End Function

        Public Property Locked As Boolean
            Get
                Return _text.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                _text.ReadOnly = value
            End Set
        End Property

        Public Property Sorted As Boolean
            Get
                Return _list.Sorted
            End Get
            Set(ByVal value As Boolean)
                _list.Sorted = value
            End Set
        End Property

        Public Function GetItems() As ListBox.ObjectCollection
            Return _list.Items
        End Function

        Public Function GetItemText(ByVal index As Integer) As String
            Return _list.GetItemText(_list.Items(index))
        End Function

        ''' <summary>Back colour and font of the whole editor (the list takes them too).</summary>
        Public Sub SetControlBackColor(ByVal value As Color)
            BackColor = value
            _text.BackColor = value
            _list.BackColor = value
        End Sub

        Public Sub SetControlFont(ByVal value As Font)
            Font = value
        End Sub

        ''' <summary>Back colour and font of the text box for the cell being edited.</summary>
        Public Sub SetEditorBackColor(ByVal value As Color)
            _text.BackColor = value
        End Sub

        Public Sub SetEditorFont(ByVal value As Font)
            _text.Font = value
        End Sub

        Public Sub SetListFont(ByVal value As Font)
            _list.Font = value
        End Sub

        Public Sub SetDisplayDateTimeMask(ByVal value As String)
            _dateTimeMask = value
        End Sub

        Public Sub SetMaxLength(ByVal value As Integer)
            _text.MaxLength = value
        End Sub

        Public Sub SetSelectionStart(ByVal value As Integer)
            _text.SelectionStart = value
        End Sub

        ''' <summary>A negative length selects nothing.</summary>
        Public Sub SetSelectionLength(ByVal value As Integer)
            _text.SelectionLength = Math.Max(0, value)
        End Sub

        ''' <summary>0 shows the drop-down button; any other value hides it.</summary>
        Public Sub SetShowDropDownButton(ByVal value As Integer)
            _showButton = (value = 0)
            _button.Visible = _showButton
            UpdateEditorLayout()
        End Sub

        Public Sub UpdateEditorLayout()
            Dim buttonWidth As Integer = If(_showButton, SystemInformation.VerticalScrollBarWidth, 0)
            _button.SetBounds(ClientSize.Width - buttonWidth, 0, buttonWidth, ClientSize.Height)
            _text.SetBounds(0, 0, ClientSize.Width - buttonWidth, ClientSize.Height)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            UpdateEditorLayout()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            _text.Focus()
        End Sub

        ''' <summary>Drops the list down under the editor, ListRows items high, with the current text's item selected.</summary>
        Private Sub ShowList()
            If ToolStripDropDown IsNot Nothing Then
                ToolStripDropDown.Show(Me, New Point(0, Height))
                Return
            End If
            If _list.Items.Count = 0 Then Return
            _list.SelectedIndex = _list.FindStringExact(_text.Text)
            _list.Size = New Size(If(DropdownListWidth > 0, DropdownListWidth, Width), _list.ItemHeight * Math.Max(1, Math.Min(ListRows, _list.Items.Count)) + 2)
            _dropDown.Items(0).Size = _list.Size
            _dropDown.Show(Me, New Point(0, Height))
            _list.Focus()
        End Sub

        Private Sub ChooseItem()
            If _list.SelectedIndex >= 0 Then Text = _list.GetItemText(_list.SelectedItem)
            _dropDown.Close()
            _text.Focus()
            _text.SelectAll()
        End Sub

        Private Sub Button_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles _button.Paint
            ControlPaint.DrawComboButton(e.Graphics, _button.ClientRectangle, ButtonState.Normal)
        End Sub

        Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _button.Click
            ShowList()
        End Sub

        Private Sub List_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _list.MouseClick
            ChooseItem()
        End Sub

        ''' <summary>Enter chooses the item and goes on to the host as the editor's KeyDown, so the cell takes it.</summary>
        Private Sub List_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _list.KeyDown
            If e.KeyCode = Keys.Enter Then
                ChooseItem()
                OnKeyDown(e)
            End If
        End Sub

        ''' <summary>Any other key goes on to the host as the editor's KeyDown.</summary>
        Private Sub Text_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _text.KeyDown
            If e.KeyCode = Keys.F4 OrElse (e.Alt AndAlso e.KeyCode = Keys.Down) Then
                ShowList()
                e.Handled = True
            Else
                OnKeyDown(e)
            End If
        End Sub

        Private Sub Text_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _text.KeyPress
            _typed = Not Char.IsControl(e.KeyChar)
        End Sub

        ''' <summary>The editor's TextChanged follows the text box. With AutoComplete, typed text is completed to the first item that starts with it; the added part stays selected.</summary>
        Private Sub Text_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _text.TextChanged
            OnTextChanged(e)
            Dim typedNow As Boolean = _typed
            _typed = False
            If Not typedNow OrElse Not AutoComplete OrElse _text.TextLength = 0 Then Return
            Dim typed As String = _text.Text
            Dim index As Integer = _list.FindString(typed)
            If index < 0 Then Return
            _text.Text = _list.GetItemText(_list.Items(index))
            _text.Select(typed.Length, _text.TextLength - typed.Length)
        End Sub
    End Class
End Namespace
