''' <summary>What the grid draws, read from the calls it makes on the Windows API stand-in (DrawLog).</summary>
Public Class DrawingTests

    ''' <summary>Shows g on a form and has it paint itself again.</summary>
    Private Shared Sub Show(ByVal g As Grid)
        Dim f As New System.Windows.Forms.Form With {.Width = 600, .Height = 400}
        g.Dock = System.Windows.Forms.DockStyle.Fill
        f.Controls.Add(g)
        f.Show()
        g.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Shared Sub OwnerDrawText()
        Dim g As New Grid With {.DrawMode = DrawModeEnum.OwnerDraw}
        AddHandler g.OwnerDrawCell, Sub(sender As Object, e As Grid.OwnerDrawCellEventArgs)
                                        Dim r As New NativeInterop.NativeMethods.Rect With {.Left = e.Bounds.Left, .Top = e.Bounds.Top, .Right = e.Bounds.Right, .Bottom = e.Bounds.Bottom}
                                        NativeInterop.NativeMethods.DrawTextA(e.hDC, "owner", -1, r, 0)
                                        e.Handled = True
                                    End Sub
        Show(g)
    End Sub

    <Fact>
    Public Sub OwnerDrawnCellsDrawOnTheGridsSurface()
        Dim calls As String() = Drawn(AddressOf OwnerDrawText)
        Dim owner As String() = calls.Where(Function(c) c.EndsWith(" owner")).Select(Function(c) c.Split(" "c)(1)).Distinct().ToArray()
        Dim fills As String() = calls.Where(Function(c) c.StartsWith("Rectangle ")).Select(Function(c) c.Split(" "c)(1)).Distinct().ToArray()
        Assert.Equal(fills, owner)
    End Sub
End Class
