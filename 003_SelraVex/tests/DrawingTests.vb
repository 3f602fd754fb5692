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

    ' The outline that Demo14 builds: a folder with a subfolder and a file in it, then a file; images first, then lines.
    Private Shared Sub Outline()
        Dim g As New Grid With {.Cols = 3, .Rows = 1}
        g.Images.Add(New System.Drawing.Bitmap(16, 16), "Folder")
        g.AddItem(0, "root" & vbTab & "x", "Folder")
        g.AddItem(1, "sub", "Folder")
        g.AddItem(2, "file", "Folder")
        g.AddItem(1, "last", "Folder")
        Show(g)
        File.AppendAllText(Environment.GetEnvironmentVariable("DRAWLOG"), "lines" & vbLf)
        g.Tree.ShowImages = False
        g.Tree.ShowLines = True
        g.Refresh()
    End Sub

    <Fact>
    Public Sub TreeColumnIndentsNodesAndDrawsTheirImagesOrLines()
        Dim calls As String() = Drawn(AddressOf Outline)
        Dim images As String() = calls.TakeWhile(Function(c) c <> "lines").ToArray(), lines As String() = calls.SkipWhile(Function(c) c <> "lines").ToArray()
        ' Where each node's text starts, and the blits of 16 x 16 images and the lines (x0 y0 x1 y1); the tree
        ' column starts at x 80, its rows at y 20, 40, 60 and 80, and each level is 16 pixels further in.
        Dim textLeft = Function(part As String(), text As String) part.Last(Function(c) c.StartsWith("DrawText ") AndAlso c.EndsWith(" " & text)).Split(" "c)(2)
        Dim shapes = Function(part As String(), kind As String, tail As String) part.Where(Function(c) c.StartsWith(kind) AndAlso c.EndsWith(tail)).Select(Function(c) String.Join(" ", c.Split(" "c).Skip(2).Take(4))).Distinct().ToArray()
        Dim nodes As String() = {"root", "sub", "file", "last"}
        Assert.Equal({"100", "116", "132", "116"}, nodes.Select(Function(n) textLeft(images, n)))
        Assert.Equal({"80 22 16 16", "96 42 16 16", "112 62 16 16", "96 82 16 16"}, shapes(images, "BitBlt ", " 16 16"))
        Assert.Empty(shapes(images, "LineTo ", ""))
        Assert.Equal({"82", "98", "114", "98"}, nodes.Select(Function(n) textLeft(lines, n)))
        Assert.Empty(shapes(lines, "BitBlt ", " 16 16"))
        Assert.Equal({"88 30 88 40", "104 50 104 60", "88 40 88 60", "88 50 96 50", "104 60 104 70", "104 70 112 70", "88 60 88 80", "88 80 88 90", "88 90 96 90"}, shapes(lines, "LineTo ", ""))
    End Sub
End Class
