''' <summary>
''' Builds a property-sheet style grid in which section header rows carry an expand/collapse image
''' in column 1 and a bold title merged across columns 2 and 3, each followed by its name/value
''' rows. Load fills rows 1 to 24, sets a combo-box, button or hyperlink editor on chosen value
''' cells, and locks the name columns. Clicking a header swaps its image key and shows or hides that
''' section's rows through SetRowVisible, so the row ranges in Grid1_Click must match the layout
''' built in Load. The button, drop-down and hyperlink handlers pick their values, list items or
''' link target by row number, so they depend on that same layout.
''' </summary>
Public Class frmDemo3

    ''' <summary>
    ''' Sets Visible on every row from Row1 to Row2 inclusive, with redraw suspended so the grid
    ''' repaints once after the loop rather than once per row; for example (18, 21, False) hides the
    ''' four Position rows. If Row1 exceeds Row2 the loop does nothing, but the grid is still
    ''' refreshed.
    ''' </summary>
    Private Sub SetRowVisible(ByVal Row1 As Integer, ByVal Row2 As Integer, ByVal Value As Boolean)
        Grid1.AutoRedraw = False
        For i As Integer = Row1 To Row2
            Grid1.Row(i).Visible = Value
        Next
        ' AutoRedraw is switched back on unconditionally, so it ends up on even if the caller had
        ' turned it off.
        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

    Private Sub mnuQuit_Click(sender As Object, e As EventArgs) Handles mnuQuit.Click
        Close()
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
        MsgBox("本例程演示如何制作一个类似属性框样式的表格。", MsgBoxStyle.Exclamation, "演示")
    End Sub

    Private Sub frmDemo3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim rng As SelraVex.Range

        ' Redraw stays off for the whole build and is restored only at the end of Load.
        Grid1.AutoRedraw = False
        Grid1.Cols = 4
        ' With 4 columns and 25 rows, and row 0 and column 0 hidden below, the visible area is
        ' rows 1 to 24 and columns 1 to 3.
        Grid1.Rows = 25

        ' Make row 0 and col 0 invisible
        Grid1.AutoScale = True
        Grid1.Row(0).Visible = False
        Grid1.Column(0).Visible = False

        ' Whole-row selection and no focus rectangle make a click highlight a complete property
        ' line, as in a property box.
        Grid1.SelectionMode = SelraVex.SelectionModeEnum.ByRow
        Grid1.DisplayFocusRect = False
        Grid1.ExtendLastCol = True
        Grid1.LockButton = True
        Grid1.ReadonlyFocusRect = SelraVex.FocusRectEnum.None
        Grid1.BorderStyle = SelraVex.BorderStyleEnum.FixedSingle
        Grid1.ScrollBars = SelraVex.ScrollBarsEnum.Vertical
        Grid1.BackColorBkg = SystemColors.Control
        Grid1.GridColor = SystemColors.Control
        Grid1.DefaultFont = New Font("Tahoma", 8.0F)

        ' Set the form's 1st columns as images.
        rng = Grid1.Range(1, 1, Grid1.Rows - 1, 1)
        ' The range covers column 1 from row 1 to Rows - 1, which is 24, giving centred images on
        ' a control-coloured strip.
        rng.Alignment = SelraVex.AlignmentEnum.GeneralCenter
        rng.BackColor = SystemColors.Control

        ' "Image2" marks an expanded section and "Image1" a collapsed one; Grid1_Click compares
        ' against these exact keys, so renaming them stops the toggling.
        Grid1.Images.Add(My.Resources.Image1, "Image1")
        Grid1.Images.Add(My.Resources.Image2, "Image2")
        ' Row 1 starts expanded, and so do the other headers set up below.
        Grid1.[Cell](1, 1).SetImage("Image2")

        Grid1.[Cell](1, 2).Text = "Appearance"
        Grid1.[Cell](1, 2).FontBold = True
        ' The title is merged over the name and value columns, so a header row shows one wide
        ' caption.
        Grid1.Range(1, 2, 1, 3).Merge()

        ' Combo-box cells get their list items from Grid1_ComboDropDown, and button cells get
        ' their values from Grid1_ButtonClick; both handlers select by these same row numbers.
        Grid1.[Cell](2, 3).CellType = SelraVex.CellTypeEnum.ComboBox
        Grid1.[Cell](4, 3).CellType = SelraVex.CellTypeEnum.ComboBox
        Grid1.[Cell](7, 3).CellType = SelraVex.CellTypeEnum.ComboBox
        Grid1.[Cell](3, 3).CellType = SelraVex.CellTypeEnum.Button
        Grid1.[Cell](6, 3).CellType = SelraVex.CellTypeEnum.Button
        Grid1.[Cell](8, 3).CellType = SelraVex.CellTypeEnum.Button
        Grid1.[Cell](9, 3).CellType = SelraVex.CellTypeEnum.Button

        Grid1.[Cell](2, 2).Text = "Appearance"
        Grid1.[Cell](2, 3).Text = "1 - 3D"
        Grid1.[Cell](3, 2).Text = "BackColor"
        Grid1.[Cell](3, 3).Text = "&HFFFFFF"
        Grid1.[Cell](4, 2).Text = "BorderStyle"
        Grid1.[Cell](4, 3).Text = "0 - None"
        Grid1.[Cell](5, 2).Text = "Caption"
        Grid1.[Cell](5, 3).Text = "Form1"
        Grid1.[Cell](6, 2).Text = "FillColor"
        Grid1.[Cell](6, 3).Text = "&HFFFFFF"
        Grid1.[Cell](7, 2).Text = "FillStyle"
        Grid1.[Cell](7, 3).Text = "0 - Solid"
        Grid1.[Cell](8, 2).Text = "ForeColor"
        Grid1.[Cell](8, 3).Text = "&H000000"
        Grid1.[Cell](9, 2).Text = "Picture"
        Grid1.[Cell](9, 3).Text = "Image1.bmp"

        Grid1.[Cell](10, 1).SetImage("Image2")
        Grid1.[Cell](10, 2).Text = "Behavior"
        Grid1.[Cell](10, 2).FontBold = True
        Grid1.Range(10, 2, 10, 3).Merge()

        Grid1.[Cell](12, 3).CellType = SelraVex.CellTypeEnum.ComboBox
        Grid1.[Cell](13, 3).CellType = SelraVex.CellTypeEnum.ComboBox
        Grid1.[Cell](14, 3).CellType = SelraVex.CellTypeEnum.ComboBox
        Grid1.[Cell](11, 3).CellType = SelraVex.CellTypeEnum.ComboBox

        Grid1.[Cell](11, 2).Text = "AutoRedraw"
        Grid1.[Cell](11, 3).Text = "False"
        Grid1.[Cell](12, 2).Text = "ClipControls"
        Grid1.[Cell](12, 3).Text = "True"
        Grid1.[Cell](13, 2).Text = "Enabled"
        Grid1.[Cell](13, 3).Text = "True"
        Grid1.[Cell](14, 2).Text = "Visible"
        Grid1.[Cell](14, 3).Text = "True"

        Grid1.[Cell](15, 1).SetImage("Image2")
        Grid1.[Cell](15, 2).Text = "Font"
        Grid1.[Cell](15, 2).FontBold = True
        Grid1.Range(15, 2, 15, 3).Merge()

        Grid1.[Cell](16, 3).CellType = SelraVex.CellTypeEnum.Button
        Grid1.[Cell](16, 2).Text = "Font"
        Grid1.[Cell](16, 3).Text = "Tahoma"

        ' The Position rows 18 to 21 get no CellType here, unlike the rows of the other sections.
        Grid1.[Cell](17, 1).SetImage("Image2")
        Grid1.[Cell](17, 2).Text = "Position"
        Grid1.[Cell](17, 2).FontBold = True
        Grid1.Range(17, 2, 17, 3).Merge()

        Grid1.[Cell](18, 2).Text = "Height"
        Grid1.[Cell](18, 3).Text = "2000"
        Grid1.[Cell](19, 2).Text = "Left"
        Grid1.[Cell](19, 3).Text = "280"
        Grid1.[Cell](20, 2).Text = "Top"
        Grid1.[Cell](20, 3).Text = "360"
        Grid1.[Cell](21, 2).Text = "Width"
        Grid1.[Cell](21, 3).Text = "3600"

        Grid1.[Cell](22, 1).SetImage("Image2")
        Grid1.[Cell](22, 2).Text = "Other"
        Grid1.[Cell](22, 2).FontBold = True
        Grid1.Range(22, 2, 22, 3).Merge()

        Grid1.[Cell](23, 2).Text = "HomePage"
        Grid1.[Cell](23, 3).Text = "SelraVex Technologies"
        ' The Tag holds the link target that Grid1_HyperLinkClick reads back for row 23.
        Grid1.[Cell](23, 3).Tag = "http://www.grid2000.com/cn"
        Grid1.[Cell](23, 3).CellType = SelraVex.CellTypeEnum.HyperLink
        Grid1.[Cell](23, 3).ForeColor = Color.Blue

        Grid1.[Cell](24, 2).Text = "About"
        Grid1.[Cell](24, 3).Text = "About SelraVex"
        ' Row 24 has no Tag, and its click opens the about box rather than supplying a target.
        Grid1.[Cell](24, 3).CellType = SelraVex.CellTypeEnum.HyperLink
        Grid1.[Cell](24, 3).ForeColor = Color.Blue

        ' Widths are set for columns 1 to 3 only, and ExtendLastCol stretches column 3 to the
        ' grid's right edge.
        Grid1.Column(1).Width = 18
        Grid1.Column(2).Width = 80
        Grid1.Column(3).Width = 80

        ' Lock the form cell.
        Grid1.Column(1).Locked = True
        Grid1.Column(2).Locked = True

        ' With the image and name columns out of the tab order, keyboard movement lands only on
        ' value cells.
        Grid1.Column(1).TabStop = False
        Grid1.Column(2).TabStop = False
        ' ComboBox(0) is the single editor that every drop-down in Grid1_ComboDropDown fills, and
        ' its list font follows the grid's default font.
        Grid1.ComboBox(0).Locked = True
        Grid1.ComboBox(0).DropDownFont = Grid1.DefaultFont

        Grid1.AutoRedraw = True
        Grid1.Refresh()
    End Sub

    ''' <summary>
    ''' Clicks on row 0, on column 0 or outside the cells give a MouseRow or MouseCol below 1 and
    ''' are ignored. Only header cells carry an image key, so other cells match neither branch. For
    ''' example, clicking row 10 while it shows Image2 sets Image1 and hides rows 11 to 14.
    ''' </summary>
    Private Sub Grid1_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles Grid1.Click
        ' Exit, if no cell is clicked.
        If Grid1.MouseRow < 1 OrElse Grid1.MouseCol < 1 Then
            Return
        End If
        ' Image1 means the section is collapsed, so the click expands it.
        If Grid1.ActiveCell.ImageKey = "Image1" Then
            Grid1.ActiveCell.SetImage("Image2")

            Select Case Grid1.ActiveCell.Row
                Case 1
                    SetRowVisible(2, 9, True)
                Case 10
                    SetRowVisible(11, 14, True)
                Case 15
                    SetRowVisible(16, 16, True)
                Case 17
                    SetRowVisible(18, 21, True)
                Case 22
                    SetRowVisible(23, 24, True)
            End Select
        ElseIf Grid1.ActiveCell.ImageKey = "Image2" Then
            ' Image2 means the section is expanded, so the click collapses it; a row not listed in
            ' the Select only has its image swapped.
            Grid1.ActiveCell.SetImage("Image1")

            Select Case Grid1.ActiveCell.Row
                Case 1
                    SetRowVisible(2, 9, False)
                Case 10
                    SetRowVisible(11, 14, False)
                Case 15
                    SetRowVisible(16, 16, False)
                Case 17
                    SetRowVisible(18, 21, False)
                Case 22
                    SetRowVisible(23, 24, False)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Writes a fixed value into the active cell for the button rows 3, 6, 8, 9 and 16 set in Load,
    ''' for example replacing "Tahoma" with "Arial" on row 16. This relies on ActiveCell being the
    ''' cell whose button was pressed.
    ''' </summary>
    Private Sub Grid1_ButtonClick(ByVal Sender As Object, ByVal e As SelraVex.Grid.ButtonClickEventArgs) Handles Grid1.ButtonClick
        Select Case e.Row
            Case 3
                Grid1.ActiveCell.Text = "&HFFFFFF"
            Case 6
                Grid1.ActiveCell.Text = "&HFFFFFF"
            Case 8
                Grid1.ActiveCell.Text = "&H000000"
            Case 9
                Grid1.ActiveCell.Text = "(None)"
            Case 16
                Grid1.ActiveCell.Text = "Arial"
        End Select
    End Sub

    ''' <summary>
    ''' Items are added to ComboBox(0) when a list is about to open, chosen by row; rows 11 to 14
    ''' all share the True/False pair.
    ''' </summary>
    Private Sub Grid1_ComboDropDown(ByVal Sender As Object, ByVal e As SelraVex.Grid.ComboDropDownEventArgs) Handles Grid1.ComboDropDown
        Select Case e.Row
            Case 2
                Grid1.ComboBox(0).Items.Add("0 - Flat")
                Grid1.ComboBox(0).Items.Add("1 - 3D")
            Case 4
                Grid1.ComboBox(0).Items.Add("0 - None")
                Grid1.ComboBox(0).Items.Add("1 - Fixed Single")
                Grid1.ComboBox(0).Items.Add("2 - Sizable")
                Grid1.ComboBox(0).Items.Add("3 - Fixed Dialog")
                Grid1.ComboBox(0).Items.Add("4 - Fixed ToolWindow")
                Grid1.ComboBox(0).Items.Add("5 - Sizable ToolWindow")
            Case 7
                Grid1.ComboBox(0).Items.Add("0 - Solid")
                Grid1.ComboBox(0).Items.Add("1 - Transparent")
            Case 11 To 14
                Grid1.ComboBox(0).Items.Add("True")
                Grid1.ComboBox(0).Items.Add("False")
        End Select
    End Sub

    ''' <summary>
    ''' Setting e.URL together with e.Changed replaces the link target. Row 23 takes it from the
    ''' cell's Tag, while row 24 gets an empty URL and shows the grid's about box.
    ''' </summary>
    Private Sub Grid1_HyperLinkClick(ByVal Sender As Object, ByVal e As SelraVex.Grid.HyperLinkClickEventArgs) Handles Grid1.HyperLinkClick
        Select Case e.Row
            Case 23
                e.URL = Grid1.[Cell](e.Row, e.Col).Tag
                e.Changed = True
            Case 24
                e.URL = ""
                e.Changed = True
                Grid1.AboutBox()
        End Select
    End Sub

End Class
