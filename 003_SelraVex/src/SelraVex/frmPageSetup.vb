Namespace SelraVex
''' <summary>
''' The grid's page-setup dialog: paper, orientation, scaling, print titles, print area and print
''' options (Page), margins in centimetres and centring (Margins), header and footer texts and fonts
''' (Header/Footer). OK writes the choices into the PageSetup it was opened on.
''' </summary>
Friend Class frmPageSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The PageSetup the dialog was opened on; only ApplyChoices writes to it, so Cancel leaves it
    ''' as it was.
    ''' </summary>
    Private ReadOnly _setup As PageSetup
    Private ReadOnly _tabs As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly _landscape As New RadioButton With {.Text = Rendering.GridHelpers.PrintStrings(42), .AutoSize = True}
    Private ReadOnly _paper As New System.Windows.Forms.ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "PaperName", .Width = 220}
    ''' <summary>
    ''' Twelve boxes, read back by index in ApplyChoices: 0 to 5 are zoom, title rows, title
    ''' columns, bottom title rows, print rows and print columns; 6 to 11 are the left, right, top,
    ''' bottom, header and footer margins.
    ''' </summary>
    Private ReadOnly _numbers(11) As NumericUpDown
    Private ReadOnly _checks(5) As CheckBox
    ''' <summary>
    ''' Indices 0 to 2 are the left, centre and right header texts, and 3 to 5 are the footer texts.
    ''' </summary>
    Private ReadOnly _texts(5) As TextBox
    ''' <summary>
    ''' For each group (0 header, 1 footer), the text box whose font that group's Font button
    ''' changes.
    ''' </summary>
    Private ReadOnly _fontBox(1) As TextBox

    Friend Sub New(ByVal setup As PageSetup)
        _setup = setup
        Text = Rendering.GridHelpers.PrintStrings(34)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 470)

        Dim table As TableLayoutPanel = AddTab(35)
        Dim portrait As New RadioButton With {.Text = Rendering.GridHelpers.PrintStrings(41), .AutoSize = True, .Checked = Not setup.Landscape}
        _landscape.Checked = setup.Landscape
        Dim orientation As New FlowLayoutPanel With {.AutoSize = True}
        orientation.Controls.AddRange(New Control() {portrait, _landscape})
        AddRow(table, 40, orientation)
        Dim printer As New Printing.PrinterSettings()
        ' The setup's PaperSize is used, or the printer's default when it is Nothing. If no listed
        ' paper has that name, nothing is selected and ApplyChoices keeps the old PaperSize.
        Dim current As String = If(setup.PaperSize, printer.DefaultPageSettings.PaperSize).PaperName
        For Each paper As Printing.PaperSize In printer.PaperSizes
            _paper.Items.Add(paper)
            If paper.PaperName = current Then _paper.SelectedItem = paper
        Next
        AddRow(table, 44, _paper)
        ' Zoom, title rows and columns, bottom title rows, then the print area's rows and columns.
        Dim values() As Integer = {setup.Zoom, setup.PrintTitleRows, setup.PrintTitleColumns, setup.PrintBottomTitleRows, setup.PrintRows, setup.PrintColumns}
        Dim captions() As Integer = {49, 52, 53, 54, 56, 57}
        For i As Integer = 0 To 5
            _numbers(i) = AddNumber(table, captions(i), values(i), 0, 1000000)
        Next
        ' Zoom is narrowed after AddNumber. NumericUpDown pulls its Value into the new limits, so
        ' a stored zoom of 5 shows 10 and 500 shows 400.
        _numbers(0).Minimum = 10
        _numbers(0).Maximum = 400
        ' Only the first four flags go on this tab. The two centring flags, at indices 4 and 5,
        ' are added on the margins tab.
        Dim flags() As Boolean = {setup.PrintFixedRow, setup.PrintFixedColumn, setup.PrintGridLines, setup.BlackAndWhite, setup.CenterHorizontally, setup.CenterVertically}
        For i As Integer = 0 To 3
            _checks(i) = AddCheck(table, 59 + i, flags(i))
        Next

        ' Left, right, top, bottom, header and footer margins.
        table = AddTab(36)
        Dim margins() As Single = {setup.LeftMargin, setup.RightMargin, setup.TopMargin, setup.BottomMargin, setup.HeaderMargin, setup.FooterMargin}
        For i As Integer = 0 To 5
            ' Two decimal places step by 0.1, and each margin is capped at 50.
            _numbers(6 + i) = AddNumber(table, 63 + i, margins(i), 2, 50)
        Next
        _checks(4) = AddCheck(table, 70, flags(4))
        _checks(5) = AddCheck(table, 71, flags(5))

        ' The Font button of each group sets the font of the box of that group last entered.
        table = AddTab(37)
        Dim texts() As String = {setup.LeftHeader, setup.CenterHeader, setup.RightHeader, setup.LeftFooter, setup.CenterFooter, setup.RightFooter}
        Dim fonts() As Font = {setup.LeftHeaderFont, setup.CenterHeaderFont, setup.RightHeaderFont, setup.LeftFooterFont, setup.CenterFooterFont, setup.RightFooterFont}
        For i As Integer = 0 To 5
            ' At i = 0 and i = 3 a group starts with its Font button. Each group uses five
            ' consecutive captions: row label 72, button 73 and texts 74 to 76 for the header,
            ' then 77, 78 and 79 to 81 for the footer.
            If i Mod 3 = 0 Then
                Dim fontButton As New Button With {.Text = Rendering.GridHelpers.PrintStrings(73 + (i \ 3) * 5), .Tag = i \ 3}
                AddHandler fontButton.Click, AddressOf ChooseFont
                AddRow(table, 72 + (i \ 3) * 5, fontButton)
            End If
            ' The box's Tag is its group index, the same as its group button's Tag.
            _texts(i) = New TextBox With {.Text = texts(i), .Font = fonts(i), .Width = 260, .Tag = i \ 3}
            AddHandler _texts(i).Enter, Sub(box As Object, e As EventArgs) _fontBox(box.Tag) = box
            AddRow(table, 74 + i + (i \ 3) * 2, _texts(i))
        Next
        ' Before any box is entered, each Font button acts on the left box of its group.
        _fontBox(0) = _texts(0)
        _fontBox(1) = _texts(3)

        ' ApplyChoices runs on Click. The button's DialogResult then ends the modal dialog with
        ' OK. AcceptButton gives the Enter key the same path.
        Dim okButton As New Button With {.Text = Rendering.GridHelpers.PrintStrings(38), .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = Rendering.GridHelpers.PrintStrings(39), .DialogResult = DialogResult.Cancel}
        AddHandler okButton.Click, AddressOf ApplyChoices
        ' With right-to-left flow, cancel, added first, sits at the far right and OK sits left of
        ' it.
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.AddRange(New Control() {cancel, okButton})
        ' The control added last docks first. So the bottom button strip takes its height, and the
        ' tabs fill what is left.
        Controls.Add(_tabs)
        Controls.Add(buttons)
        AcceptButton = okButton
        CancelButton = cancel
    End Sub

    ''' <summary>
    ''' Each tab holds a two-column table docked at the top. AddRow, AddNumber and AddCheck fill it
    ''' row by row.
    ''' </summary>
    Private Function AddTab(ByVal caption As Integer) As TableLayoutPanel
        Dim page As New TabPage(Rendering.GridHelpers.PrintStrings(caption))
        Dim table As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        page.Controls.Add(table)
        _tabs.TabPages.Add(page)
        Return table
    End Function

    ''' <summary>
    ''' The label and the control fill the two columns of one table row.
    ''' </summary>
    Private Sub AddRow(ByVal table As TableLayoutPanel, ByVal caption As Integer, ByVal box As Control)
        table.Controls.Add(New Label With {.Text = Rendering.GridHelpers.PrintStrings(caption), .AutoSize = True, .Anchor = AnchorStyles.Left})
        table.Controls.Add(box)
    End Sub

    ''' <summary>
    ''' The value is clamped into 0 to maximum before it is assigned, because NumericUpDown rejects
    ''' a Value outside its range. For example, a margin of 60 shows as 50.
    ''' </summary>
    Private Function AddNumber(ByVal table As TableLayoutPanel, ByVal caption As Integer, ByVal value As Decimal, ByVal places As Integer, ByVal maximum As Decimal) As NumericUpDown
        Dim box As New NumericUpDown With {.DecimalPlaces = places, .Increment = If(places > 0, 0.1D, 1D), .Maximum = maximum, .Value = Math.Max(0, Math.Min(maximum, value))}
        AddRow(table, caption, box)
        Return box
    End Function

    ''' <summary>
    ''' Spanning both columns keeps the check box on a row of its own, so the next AddRow still
    ''' starts at the label column.
    ''' </summary>
    Private Function AddCheck(ByVal table As TableLayoutPanel, ByVal caption As Integer, ByVal value As Boolean) As CheckBox
        Dim box As New CheckBox With {.Text = Rendering.GridHelpers.PrintStrings(caption), .Checked = value, .AutoSize = True}
        table.Controls.Add(box)
        table.SetColumnSpan(box, 2)
        Return box
    End Function

    ''' <summary>
    ''' The button's Tag selects the group's last-entered box. The dialog starts from that box's
    ''' font and changes it only on OK.
    ''' </summary>
    Private Sub ChooseFont(ByVal sender As Object, ByVal e As EventArgs)
        Using dialog As New FontDialog
            dialog.Font = _fontBox(sender.Tag).Font
            If dialog.ShowDialog(Me) = DialogResult.OK Then _fontBox(sender.Tag).Font = dialog.Font
        End Using
    End Sub

    ''' <summary>
    ''' Copies every control back by the same indices the constructor used. Decimal values are
    ''' converted to the property types on assignment.
    ''' </summary>
    Private Sub ApplyChoices(ByVal sender As Object, ByVal e As EventArgs)
        With _setup
            .Landscape = _landscape.Checked
            ' Leaving the paper list without a selection keeps the existing PaperSize.
            If _paper.SelectedItem IsNot Nothing Then .PaperSize = _paper.SelectedItem
            .Zoom = _numbers(0).Value
            .PrintTitleRows = _numbers(1).Value
            .PrintTitleColumns = _numbers(2).Value
            .PrintBottomTitleRows = _numbers(3).Value
            .PrintRows = _numbers(4).Value
            .PrintColumns = _numbers(5).Value
            .LeftMargin = _numbers(6).Value
            .RightMargin = _numbers(7).Value
            .TopMargin = _numbers(8).Value
            .BottomMargin = _numbers(9).Value
            .HeaderMargin = _numbers(10).Value
            .FooterMargin = _numbers(11).Value
            .PrintFixedRow = _checks(0).Checked
            .PrintFixedColumn = _checks(1).Checked
            .PrintGridLines = _checks(2).Checked
            .BlackAndWhite = _checks(3).Checked
            .CenterHorizontally = _checks(4).Checked
            .CenterVertically = _checks(5).Checked
            .LeftHeader = _texts(0).Text
            .CenterHeader = _texts(1).Text
            .RightHeader = _texts(2).Text
            .LeftFooter = _texts(3).Text
            .CenterFooter = _texts(4).Text
            .RightFooter = _texts(5).Text
            ' The fonts are read from the text boxes, which carry whatever ChooseFont set on them.
            .LeftHeaderFont = _texts(0).Font
            .CenterHeaderFont = _texts(1).Font
            .RightHeaderFont = _texts(2).Font
            .LeftFooterFont = _texts(3).Font
            .CenterFooterFont = _texts(4).Font
            .RightFooterFont = _texts(5).Font
        End With
    End Sub
End Class
End Namespace
