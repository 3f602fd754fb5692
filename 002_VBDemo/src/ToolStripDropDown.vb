' Wraps the WinForms drop-down so its window gets the composited extended style, which
' double-buffers painting of the window and its hosted controls.
Imports System.ComponentModel
Imports System.Windows.Forms

<DesignTimeVisible(False)>
Public Class ToolStripDropDown
    Inherits System.Windows.Forms.ToolStripDropDown
    Private Const WS_EX_COMPOSITED As Int32 = &H2000000
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' OR adds composition while keeping the extended styles the base class already set.
            cp.ExStyle = cp.ExStyle Or WS_EX_COMPOSITED
            Return cp
        End Get
    End Property
End Class
