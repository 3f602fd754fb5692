''' <summary>Drives the demo forms as a user would: opens them as frmMain does (but not modally), clicks menu
''' items, raises the grid events a user action would and answers the modal dialogs they open from a timer.</summary>
Module UI
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Function Open(Of T As {Form, New})() As T
        Dim f As New T
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>A control or field the form keeps to itself.</summary>
    Function Member(o As Object, name As String) As Object
        Dim p = o.GetType().GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, Flags).GetValue(o)
    End Function

    ''' <summary>Calls the form's handler of a grid event with the args the grid would pass.</summary>
    Sub Raise(f As Form, handler As String, e As Object)
        f.GetType().GetMethod(handler, Flags).Invoke(f, {Member(f, "Grid1"), e})
        Application.DoEvents()
    End Sub

    ''' <summary>Feeds a control an input as Windows Forms would (OnMouseDown, OnClick, OnKeyDown, ...).</summary>
    Sub Input(c As Control, method As String, e As EventArgs)
        c.GetType().GetMethod(method, Flags).Invoke(c, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Moves the mouse onto the cell and presses the button there; a left press ends in a click.</summary>
    Sub ClickCell(g As SelraVex.Grid, row As Integer, col As Integer, Optional button As MouseButtons = MouseButtons.Left)
        Dim p As Point = Nothing
        For y = 0 To g.ClientSize.Height Step 2
            For x = 0 To g.ClientSize.Width Step 2
                Dim c = g.HitTest(x, y)
                If c IsNot Nothing AndAlso c.Row = row AndAlso c.Col = col Then p = New Point(x + 1, y + 1) : Exit For
            Next
            If Not p.IsEmpty Then Exit For
        Next
        Cursor.Position = g.PointToScreen(p)
        Input(g, "OnMouseDown", New MouseEventArgs(button, 1, p.X, p.Y, 0))
        If button = MouseButtons.Left Then Input(g, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>The text box of the cell editor open on the grid.</summary>
    Function EditorBox(g As SelraVex.Grid) As TextBox
        Return g.Controls.Cast(Of Control).Where(Function(c) c.Visible).SelectMany(Function(c) c.Controls.OfType(Of TextBox)()).First()
    End Function

    ''' <summary>Keys typed into a text box: KeyPress, then the character goes in where the box lets it through.</summary>
    Sub TypeInto(box As TextBox, text As String)
        For Each ch In text
            Dim e As New KeyPressEventArgs(ch)
            Input(box, "OnKeyPress", e)
            If Not e.Handled Then box.SelectedText = e.KeyChar
        Next
    End Sub

    Sub Click(f As Form, item As String)
        CType(Member(f, item), ToolStripItem).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Runs action; each modal dialog it opens gets input typed into its text box (if any) and is
    ''' accepted, or closed if it stays open. Returns the dialogs' captions and messages.</summary>
    Function Answering(action As Action, Optional input As String = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim last As Form = Nothing
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim d = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                 If d Is Nothing Then Return
                                 If d Is last Then d.Close() : Return
                                 last = d
                                 Dim fi = d.GetType().GetField("msgbox_text", Flags)
                                 seen.Add(d.Text & If(fi Is Nothing, "", ": " & fi.GetValue(d)))
                                 If input IsNot Nothing Then Type(d, input)
                                 d.BeginInvoke(New Action(Sub() If d.AcceptButton IsNot Nothing Then d.AcceptButton.PerformClick() Else d.Close()))
                             End Sub
        tmr.Start()
        Try
            action()
            Application.DoEvents()
        Finally
            tmr.Dispose()
        End Try
        Return seen
    End Function

    Private Sub Type(c As Control, input As String)
        If TypeOf c Is TextBox OrElse TypeOf c Is System.Windows.Forms.ComboBox AndAlso CType(c, System.Windows.Forms.ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then c.Text = input
        For Each child As Control In c.Controls
            Type(child, input)
        Next
    End Sub
End Module
