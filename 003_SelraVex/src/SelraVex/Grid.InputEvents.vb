Option Strict Off
Option Explicit On

Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Holds the date picker editor. Because it is WithEvents,
    ''' assigning a new instance moves any Handles-bound handlers to that instance and detaches them
    ''' from the old one.
    ''' </summary>
    Friend WithEvents DatePickerEditor As DatePickerControls.DatePicker
    ''' <summary>
    ''' Holds the masked text box editor. Being Friend, it can be reached from anywhere in this
    ''' assembly, not only from this class.
    ''' </summary>
    Friend WithEvents RowModel As MaskedEditing.MaskedTextBox
    ''' <summary>
    ''' Holds the drop-down combo editor.
    ''' </summary>
    Friend WithEvents ColumnModel As Global.SelraVex.Controls.ComboEditor
    ''' <summary>
    ''' Any Handles-bound Tick handler follows whichever timer instance is assigned here.
    ''' </summary>
    Friend WithEvents RedrawTimer As System.Windows.Forms.Timer
    Friend WithEvents ScrollTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' These picture boxes are the grid's drawing surfaces.
    ''' </summary>
    Friend WithEvents HeaderPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents FooterPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents LeftPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents RightPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents CornerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents PaintSurface As System.Windows.Forms.PictureBox
    Friend WithEvents BlinkTimer As System.Windows.Forms.Timer

    '''<summary>
    '''Raised when the user clicks within the grid.
    '''</summary>
    Public Event Click As Grid.ClickEventHandler

    '''<summary>
    '''Raised when the user double-clicks within the grid.
    '''</summary>
    Public Event DoubleClick As Grid.DoubleClickEventHandler

    '''<summary>
    '''Raised when you press a key and the grid control has the focus.
    '''</summary>
    Public Event KeyDown As Grid.KeyDownEventHandler

    '''<summary>
    '''Raised when you press a key and the grid control has the focus. KeyPress is raised after KeyDown and before KeyUp.
    '''</summary>
    Public Event KeyPress As Grid.KeyPressEventHandler

    '''<summary>
    '''Raised when you release a key and the grid control has the focus.
    '''</summary>
    Public Event KeyUp As Grid.KeyUpEventHandler

    '''<summary>
    '''Raised when the user presses the mouse button while the pointer is within the grid.
    '''</summary>
    Public Event MouseDown As Grid.MouseDownEventHandler

    '''<summary>
    '''Raised when the mouse pointer hovers over the grid.
    '''</summary>
    Public Event MouseHover As Grid.MouseHoverEventHandler

    '''<summary>
    '''Raised when the mouse pointer is moved over the grid.
    '''</summary>
    Public Event MouseMove As Grid.MouseMoveEventHandler

    '''<summary>
    '''Raised when the user releases the mouse button while the pointer is within the grid.
    '''</summary>
    Public Event MouseUp As Grid.MouseUpEventHandler

    '''<summary>
    '''Occurs when the user moved a column and the mouse button has been released.
    '''</summary>
    Public Event AfterReorderColumn As Grid.AfterReorderColumnEventHandler

End Class
End Namespace
