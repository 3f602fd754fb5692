Imports System.ComponentModel
Imports System.Windows.Forms

<DesignTimeVisible(False)>
Public Class ToolStripDropDown
    Inherits System.Windows.Forms.ToolStripDropDown
    ''' <summary>
    ''' Composited painting double-buffers the drop-down and its hosted grid, reducing flicker
    ''' on redraw.
    ''' </summary>
    Private Const WS_EX_COMPOSITED As Int32 = &H2000000
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim I As CreateParams = MyBase.CreateParams
            I.ExStyle = I.ExStyle Or WS_EX_COMPOSITED
            Return I
        End Get
    End Property
End Class
