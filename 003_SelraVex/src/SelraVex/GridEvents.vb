Namespace SelraVex
Partial Public Class Grid

    Public Event MaskError As MaskErrorEventHandler
    Public Event GetCellText As GetCellTextEventHandler
    Public Event SetCellText As SetCellTextEventHandler
    Public Event RowHeightChange As RowHeightChangeEventHandler
    Public Event ColWidthChange As ColWidthChangeEventHandler
    Public Event ButtonClick As ButtonClickEventHandler
    Public Event ComboDropDown As ComboDropDownEventHandler
    Public Event HyperLinkClick As HyperLinkClickEventHandler
    Public Event BeforeUserDeleteRow As BeforeUserDeleteRowEventHandler

    ''' <summary>
    ''' The delegates are nested in Grid, so outside code names them as Grid.ClickEventHandler and
    ''' so on. Each takes the sender as Object plus one args object, and the key and mouse ones
    ''' reuse the Windows Forms KeyEventArgs, KeyPressEventArgs and MouseEventArgs classes.
    ''' </summary>
    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub DoubleClickEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub KeyDownEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Delegate Sub KeyPressEventHandler(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    Public Delegate Sub KeyUpEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Delegate Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub MouseHoverEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub AfterReorderColumnEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub CellChangeEventHandler(ByVal sender As Object, ByVal e As CellChangeEventArgs)
    Public Delegate Sub CellChangingEventHandler(ByVal sender As Object, ByVal e As CellChangingEventArgs)
    Public Delegate Sub AfterUserSortEventHandler(ByVal sender As Object, ByVal e As AfterUserSortEventArgs)
    Public Delegate Sub BeforeUserSortEventHandler(ByVal sender As Object, ByVal e As BeforeUserSortEventArgs)
    Public Delegate Sub DataErrorEventHandler(ByVal sender As Object, ByVal e As DataErrorEventArgs)
    Public Delegate Sub EditRowEventHandler(ByVal sender As Object, ByVal e As EditRowEventArgs)
    Public Delegate Sub EnterRowEventHandler(ByVal sender As Object, ByVal e As EnterRowEventArgs)
    Public Delegate Sub LeaveCellEventHandler(ByVal sender As Object, ByVal e As LeaveCellEventArgs)
    Public Delegate Sub LeaveRowEventHandler(ByVal sender As Object, ByVal e As LeaveRowEventArgs)
    Public Delegate Sub OwnerDrawCellEventHandler(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs)
    ''' <summary>
    ''' Inside Grid the name PrintPageEventArgs resolves to the nested class declared further down,
    ''' not to System.Drawing.Printing.PrintPageEventArgs, so this delegate carries the grid's own
    ''' page, Graphics, hDC and FirstPass fields.
    ''' </summary>
    Public Delegate Sub PrintPageEventHandler(ByVal sender As Object, ByVal e As PrintPageEventArgs)
    Public Delegate Sub PercentCompleteEventHandler(ByVal sender As Object, ByVal e As PercentCompleteEventArgs)
    Public Delegate Sub RowColChangeEventHandler(ByVal sender As Object, ByVal e As RowColChangeEventArgs)
    Public Delegate Sub MaskErrorEventHandler(ByVal sender As Object, ByVal e As MaskErrorEventArgs)
    Public Delegate Sub GetCellTextEventHandler(ByVal sender As Object, ByVal e As GetCellTextEventArgs)
    Public Delegate Sub SetCellTextEventHandler(ByVal sender As Object, ByVal e As SetCellTextEventArgs)
    Public Delegate Sub RowHeightChangeEventHandler(ByVal sender As Object, ByVal e As RowHeightChangeEventArgs)
    Public Delegate Sub ColWidthChangeEventHandler(ByVal sender As Object, ByVal e As ColWidthChangeEventArgs)
    Public Delegate Sub ButtonClickEventHandler(ByVal sender As Object, ByVal e As ButtonClickEventArgs)
    Public Delegate Sub ComboDropDownEventHandler(ByVal sender As Object, ByVal e As ComboDropDownEventArgs)
    Public Delegate Sub HyperLinkClickEventHandler(ByVal sender As Object, ByVal e As HyperLinkClickEventArgs)
    Public Delegate Sub BeforeUserDeleteRowEventHandler(ByVal sender As Object, ByVal e As BeforeUserDeleteRowEventArgs)

    ' Base of the args that name one cell.
    Public Class CellEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Row and Col are ReadOnly and assigned only here, so no handler can redirect which cell
        ''' an event concerns. Derived classes pass both through MyBase.New.
        ''' </summary>
        Public ReadOnly Row, Col As Integer
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    ''' <summary>
    ''' This class adds nothing to the inherited Row and Col, and neither do the other three plain
    ''' classes down to MaskErrorEventArgs. The separate classes keep each delegate's signature
    ''' distinct.
    ''' </summary>
    Public Class CellChangeEventArgs
        Inherits CellEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class CellChangingEventArgs
        Inherits CellEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class RowColChangeEventArgs
        Inherits CellEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class MaskErrorEventArgs
        Inherits CellEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    ''' <summary>
    ''' URL and Changed are writable fields, so a handler can replace the link text and set the
    ''' flag. The constructor leaves Changed at its default False.
    ''' </summary>
    Public Class HyperLinkClickEventArgs
        Inherits CellEventArgs
        Public URL As String
        Public Changed As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal url As String)
            MyBase.New(row, col)
            Me.URL = url
        End Sub
    End Class

    ''' <summary>
    ''' Text and Changed are both writable and start from whatever the constructor is given. A
    ''' handler can therefore replace the text and mark that it did.
    ''' </summary>
    Public Class GetCellTextEventArgs
        Inherits CellEventArgs
        Public Text As String
        Public Changed As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal changed As Boolean)
            MyBase.New(row, col)
            Me.Text = text
            Me.Changed = changed
        End Sub
    End Class

    ''' <summary>
    ''' Text is ReadOnly while Cancel is writable. A handler sees the proposed text and can veto it,
    ''' but cannot rewrite it.
    ''' </summary>
    Public Class SetCellTextEventArgs
        Inherits CellEventArgs
        Public ReadOnly Text As String
        Public Cancel As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal cancel As Boolean)
            MyBase.New(row, col)
            Me.Text = text
            Me.Cancel = cancel
        End Sub
    End Class

    ' NewRow and NewCol are the cell being moved to; the handler may change them.
    Public Class LeaveCellEventArgs
        Inherits CellEventArgs
        ''' <summary>
        ''' The args are a class instance, so every handler gets the same object. A change to
        ''' NewRow, NewCol or Cancel made by one handler is seen by handlers that run later and by
        ''' the code that raised the event once RaiseEvent returns.
        ''' </summary>
        Public ReadOnly Text As String
        Public NewRow, NewCol As Integer
        Public Cancel As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal newRow As Integer, ByVal newCol As Integer, ByVal cancel As Boolean)
            MyBase.New(row, col)
            Me.Text = text
            Me.NewRow = newRow
            Me.NewCol = newCol
            Me.Cancel = cancel
        End Sub
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits CellEventArgs
        ''' <summary>
        ''' Both a GDI+ Graphics and a raw device-context handle are offered for drawing into
        ''' Bounds. Handled is the only field a handler can set.
        ''' </summary>
        Public ReadOnly Graphics As Graphics
        Public ReadOnly hDC As IntPtr
        ''' <summary>
        ''' Rectangle is a structure held in a ReadOnly field, so a mutating call such as
        ''' e.Bounds.Inflate(2, 2) acts on a temporary copy and leaves Bounds unchanged.
        ''' </summary>
        Public ReadOnly Bounds As Rectangle
        Public Handled As Boolean
        Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal graphics As Graphics, ByVal hDC As IntPtr, ByVal bounds As Rectangle, ByVal handled As Boolean)
            MyBase.New(row, col)
            Me.Graphics = graphics
            Me.hDC = hDC
            Me.Bounds = bounds
            Me.Handled = handled
        End Sub
    End Class

    ' Base of the args that name one row.
    Public Class RowEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Row is fixed at construction. The row-only subclasses below inherit it unchanged.
        ''' </summary>
        Public ReadOnly Row As Integer
        Public Sub New(ByVal row As Integer)
            Me.Row = row
        End Sub
    End Class

    Public Class EditRowEventArgs
        Inherits RowEventArgs
        Public Sub New(ByVal row As Integer)
            MyBase.New(row)
        End Sub
    End Class

    Public Class EnterRowEventArgs
        Inherits RowEventArgs
        Public Sub New(ByVal row As Integer)
            MyBase.New(row)
        End Sub
    End Class

    ''' <summary>
    ''' ButtonClickEventArgs and ComboDropDownEventArgs carry only a row and no column, unlike the
    ''' cell-based args above.
    ''' </summary>
    Public Class ButtonClickEventArgs
        Inherits RowEventArgs
        Public Sub New(ByVal row As Integer)
            MyBase.New(row)
        End Sub
    End Class

    Public Class ComboDropDownEventArgs
        Inherits RowEventArgs
        Public Sub New(ByVal row As Integer)
            MyBase.New(row)
        End Sub
    End Class

    Public Class LeaveRowEventArgs
        Inherits RowEventArgs
        ''' <summary>
        ''' Cancel starts from the constructor argument and stays writable, so any handler can set
        ''' it. Handlers attached later still see the value left by earlier ones.
        ''' </summary>
        Public Cancel As Boolean
        Public Sub New(ByVal row As Integer, ByVal cancel As Boolean)
            MyBase.New(row)
            Me.Cancel = cancel
        End Sub
    End Class

    ''' <summary>
    ''' There is no explicit constructor, so the implicit parameterless one leaves Cancel False, and
    ''' no row is named.
    ''' </summary>
    Public Class BeforeUserDeleteRowEventArgs
        Inherits EventArgs
        Public Cancel As Boolean
    End Class

    Public Class AfterUserSortEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Col is the only data carried, and BeforeUserSortEventArgs below has the same shape.
        ''' Neither offers a Cancel field, so a handler can read the sorted column but not stop or
        ''' redirect the sort through these args.
        ''' </summary>
        Public ReadOnly Col As Integer
        Public Sub New(ByVal col As Integer)
            Me.Col = col
        End Sub
    End Class

    Public Class BeforeUserSortEventArgs
        Inherits EventArgs
        Public ReadOnly Col As Integer
        Public Sub New(ByVal col As Integer)
            Me.Col = col
        End Sub
    End Class

    Public Class RowHeightChangeEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Both ends are stored exactly as passed and are not reordered. For example, New(5, 2)
        ''' keeps FirstRow 5 and LastRow 2.
        ''' </summary>
        Public ReadOnly FirstRow, LastRow As Integer
        Public Sub New(ByVal firstRow As Integer, ByVal lastRow As Integer)
            Me.FirstRow = firstRow
            Me.LastRow = lastRow
        End Sub
    End Class

    Public Class ColWidthChangeEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Like the row version above, FirstCol and LastCol are taken as given, with no ordering or
        ''' range applied by the constructor.
        ''' </summary>
        Public ReadOnly FirstCol, LastCol As Integer
        Public Sub New(ByVal firstCol As Integer, ByVal lastCol As Integer)
            Me.FirstCol = firstCol
            Me.LastCol = lastCol
        End Sub
    End Class

    Public Class DataErrorEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Exception is ReadOnly, but ThrowException is writable and starts from the constructor
        ''' argument. A handler can flip it after seeing the error.
        ''' </summary>
        Public ReadOnly Exception As Exception
        Public ThrowException As Boolean
        Public Sub New(ByVal exception As Exception, ByVal throwException As Boolean)
            Me.Exception = exception
            Me.ThrowException = throwException
        End Sub
    End Class

    Public Class PercentCompleteEventArgs
        Inherits EventArgs
        Public ReadOnly Message As String
        ''' <summary>
        ''' Percent is stored as passed, with no range enforced here. Message travels alongside it
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Percent As Integer
        Public Sub New(ByVal message As String, ByVal percent As Integer)
            Me.Message = message
            Me.Percent = percent
        End Sub
    End Class

    Public Class PrintPageEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Every field is ReadOnly, so a page handler can only read the page number, drawing
        ''' surfaces, bounds and FirstPass flag. Unlike the other args with Cancel or Handled, it
        ''' has nothing to hand back.
        ''' </summary>
        Public ReadOnly Page As Integer
        Public ReadOnly Graphics As Graphics
        Public ReadOnly hDC As IntPtr
        Public ReadOnly Bounds As Rectangle
        Public ReadOnly FirstPass As Boolean
        Public Sub New(ByVal page As Integer, ByVal graphics As Graphics, ByVal hDC As IntPtr, ByVal bounds As Rectangle, ByVal firstPass As Boolean)
            Me.Page = page
            Me.Graphics = graphics
            Me.hDC = hDC
            Me.Bounds = bounds
            Me.FirstPass = firstPass
        End Sub
    End Class

End Class
End Namespace
