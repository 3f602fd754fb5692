Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl

    ' The highest binary file version LoadFromFile reads; SaveFile writes it.
    Private Const CurrentFileVersion As Integer = 4400
    ' Pictures are kept in the XML layout as base-64 chunks of this many bytes.
    Private Const ChunkSize As Integer = 10240

    Private printSettings As New PageSetup
    Private sheetNames() As String
    Private UseMsgBox As Boolean = True
    Private lastMessage As String
    ' Registered by the copy side of the grid's own clipboard format; 0 while nothing registered it.
    Private _clipboardFormat As Integer
    Private _editMode As Integer
    Private _ownerDrawMode As Integer
    Private _arrowStyle As Integer
    Private _showRowIndicator As Boolean
    Private _selectionRedrawn As Boolean
    Private _fixedColumnWidth As Long
    ' Format strings of the columns; ColumnInfo.FormatIndex points in here and 0 is "no format".
    Private ReadOnly _formatStrings As New List(Of String) From {""}

    ' Sheet options the XML layout keeps (Grid.XmlWrite writes them, Grid.XmlRead reads them).
    Private _readOnly, _allowUserSort, _extendLastColumn, _allowUserResizing, _hideSelection, _allowUserPaste, _showFocusRect, _showScrollTips As Boolean
    Private _cellBorderStyle, _dragMode, _scrollMode, _maxUndoSteps, _errorMode As Integer
    Private _selectionMode As Short
    Private _gridLineMode As Byte
    ' Sheet options the binary file keeps (Grid.LoadFromFile reads them, SaveFile writes them).
    Private _drawOption, _selectionOption, _scrollOption, _displayOption, _gridOption, _gridOption2, _editOption, _extraOption, _sheetOption, _headerOption1, _headerOption2, _boolOption, _newOption1, _newOption2 As Boolean

    ''' <summary>
    ''' An empty sheet of 50 rows and 10 columns, one fixed row and one fixed column, with the
    ''' defaults the XML layout leaves out. The back buffer is a memory DC on the screen.
    ''' </summary>
    Public Sub New()
        Dim screenDc As Integer
        Rendering.GridHelpers.InitializeResources()
        Rendering.GridHelpers.QueryDeviceResolution()
        BarcodeRendering.BarcodeRenderer.InitBarcodes()
        InitializeComponent()
        _cellHeap = NativeInterop.NativeMethods.HeapCreate(0, 0, 0)
        _layout.MinColumn = 1 : _layout.MinRow = 1 : _layout.MaxColumn = 49 : _layout.MaxRow = 9
        _layout.ScrollBarMode = 2 : _layout.ColumnResizeMode = 3 : _layout.ShowHScroll = True : _layout.ShowVScroll = True
        _defaultColumnWidth = 80 : _fixedColumnWidth = 80 : _defaultRowHeight = 20
        _rowNumberOffset = 1 : _maxUndoSteps = 200 : _errorMode = 3 : _selectionMode = 3 : _maxTooltipWidth = 200 : _gridLineMode = 1
        _boldFixedCell = True : _isMultiSelect = True : _allowUserResizing = True : _showFocusRect = True : _showScrollTips = True
        ' The layout is laid out only while the flags add up to more than 0 (Grid.Styles).
        _hiddenRowFlags = New Byte() {1, 0} : _hiddenRowCount = 1
        ' No column or row is being resized.
        ColumnSplitIndex = -1 : RowSplitIndex = -1
        With _appearance
            .BackColor = Color.White : .BackColorAlternate = Color.White : .EditorBackColor = Color.White : .EvenRowBackColor = Color.White : .OddRowBackColor = Color.White : .ActiveCellBackColor = Color.White
            .BackColorBkg = SystemColors.AppWorkspace : .CommentColor = Color.FromArgb(255, 255, 200) : .FixedBackColor = SystemColors.Control : .ScrollBarColor = SystemColors.Control
            .SelectionBorderColor = SystemColors.Highlight : .SelectionBackColor = SystemColors.Highlight : .FixedSelectionBackColor = SystemColors.Highlight : .ForeColor = Color.Black : .FixedForeColor = Color.Black : .GridColor = SystemColors.ControlDark
            .CommentIndicatorColor = Color.Red : .BorderColor = Color.Black : .CellBorderColor = Color.FromArgb(192, 192, 192) : .EditorForeColor = Color.Black : .DisabledForeColor = Color.Gray
        End With
        _cellHandles = New IntPtr(_layout.MaxRow, _layout.MaxColumn) {}
        NewFile()
        ' Style entry 0: black text (BoxBackColor) on a white fill (BoxForeColor).
        _styleTable(0).BoxBackColor = Color.Black : _styleTable(0).BoxForeColor = Color.White
        UpdateBindingFlags()
        screenDc = NativeInterop.NativeMethods.GetDC(0)
        _bufferDc = NativeInterop.NativeMethods.CreateCompatibleDC(screenDc)
        _bufferBitmap = NativeInterop.NativeMethods.CreateCompatibleBitmap(screenDc, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
        _oldBufferBitmap = NativeInterop.NativeMethods.SelectObject(_bufferDc, _bufferBitmap)
        ' The cells are drawn on this DC; OwnerDrawCell hands it to the handlers as hDC.
        _bufferHdc = New IntPtr(_bufferDc)
        NativeInterop.NativeMethods.ReleaseDC(0, screenDc)
        ' GDI+ draws on the back buffer only where the DC is a real one; elsewhere on a 1-pixel bitmap.
        _bufferGraphics = If(Rendering.GridHelpers.IsWindows, Graphics.FromHdc(New IntPtr(_bufferDc)), Graphics.FromImage(New Bitmap(1, 1)))
        _dropdownBitmap = My.Resources.Resources.Arrow : _checkBitmap = My.Resources.Resources.NewRow
        SetRange(_selection, -1, -1, -1, -1)
        SetRange(_layout.ActiveRange, 1, 1, 1, 1)
        _layout.SelectionRange = _layout.ActiveRange
        SetCurrentCell(1, 1)
        _isInitialized = True : _isReady = True : _isDragging = True
        RefreshLayout()
    End Sub

#Region "Controls"

    Private Sub SetRedrawTimer(ByVal value As System.Windows.Forms.Timer)
        RedrawTimer = value
    End Sub
    Private Function GetRedrawTimer() As System.Windows.Forms.Timer
        Return RedrawTimer
    End Function
    Private Sub SetScrollTimer(ByVal value As System.Windows.Forms.Timer)
        ScrollTimer = value
    End Sub
    Private Function GetScrollTimer() As System.Windows.Forms.Timer
        Return ScrollTimer
    End Function
    Private Sub SetBlinkTimer(ByVal value As System.Windows.Forms.Timer)
        BlinkTimer = value
    End Sub
    Private Function GetBlinkTimer() As System.Windows.Forms.Timer
        Return BlinkTimer
    End Function
    Private Sub SetCornerPictureBox(ByVal value As PictureBox)
        CornerPictureBox = value
    End Sub
    Private Function GetCornerPictureBox() As PictureBox
        Return CornerPictureBox
    End Function
    Private Sub SetRightPictureBox(ByVal value As PictureBox)
        RightPictureBox = value
    End Sub
    Private Function GetRightPictureBox() As PictureBox
        Return RightPictureBox
    End Function
    Private Sub SetHeaderPictureBox(ByVal value As PictureBox)
        HeaderPictureBox = value
    End Sub
    Private Function GetHeaderPictureBox() As PictureBox
        Return HeaderPictureBox
    End Function
    Private Sub SetFooterPictureBox(ByVal value As PictureBox)
        FooterPictureBox = value
    End Sub
    Friend Function GetFooterPictureBox() As PictureBox
        Return FooterPictureBox
    End Function
    Private Sub SetLeftPictureBox(ByVal value As PictureBox)
        LeftPictureBox = value
    End Sub
    Friend Function GetLeftPictureBox() As PictureBox
        Return LeftPictureBox
    End Function
    Private Sub SetPaintSurface(ByVal value As PictureBox)
        PaintSurface = value
    End Sub
    Private Function GetPaintSurface() As PictureBox
        Return PaintSurface
    End Function
    Private Sub SetColumnModel(ByVal value As Global.SelraVex.Controls.ComboEditor)
        ColumnModel = value
    End Sub
    Private Function GetColumnModel() As Global.SelraVex.Controls.ComboEditor
        Return ColumnModel
    End Function
    Private Sub SetRowModel(ByVal value As MaskedEditing.MaskedTextBox)
        RowModel = value
    End Sub
    Private Function GetRowModel() As MaskedEditing.MaskedTextBox
        Return RowModel
    End Function
    Private Function GetTextEditor() As MaskedTextInput.MaskedTextEditor
        Return TextEditor
    End Function
    Private Function GetCalendarEditor() As DatePickerControls.DatePicker
        Return CalendarEditor
    End Function
    Private Function GetHorizontalScrollBar() As HScrollBar
        Return HScrollBar
    End Function
    Private Function GetVerticalScrollBar() As VScrollBar
        Return VScrollBar
    End Function

    ' A disposed grid's timers stop.
    Private Sub SetDisposed(ByVal value As Boolean)
        RedrawTimer.Enabled = Not value : ScrollTimer.Enabled = Not value : BlinkTimer.Enabled = Not value
    End Sub

    Private Sub SetTrackingMode(ByVal value As Boolean)
        Capture = value
    End Sub

    ''' <summary>One of the cell editors: text, calendar, row model or a drop-down list.</summary>
    Private Function IsCellEditor(ByVal c As Control) As Boolean
        Return c Is TextEditor OrElse c Is CalendarEditor OrElse c Is RowModel OrElse TypeOf c Is Global.SelraVex.Controls.ComboEditor
    End Function

    ''' <summary>
    ''' Hides every cell editor, dropping what was typed in it; with refocus the grid takes back the
    ''' focus one of them had.
    ''' </summary>
    Private Sub HideEditors(ByVal refocus As Boolean)
        Dim focused As Control = Nothing
        _hasPendingEdit = False
        For Each editor As Control In Me.Controls
            If IsCellEditor(editor) Then
                If editor.ContainsFocus Then focused = editor
                editor.Visible = False
            End If
        Next
        If refocus AndAlso focused IsNot Nothing Then
            ' Mono hands the grid's focus on to the control it last activated, hidden or not; taking
            ' the editor out and back in clears that, so the grid itself gets the keys.
            Dim index As Integer = Controls.GetChildIndex(focused)
            Controls.Remove(focused) : Controls.Add(focused) : Controls.SetChildIndex(focused, index)
            Focus()
        End If
    End Sub

    ''' <summary>
    ''' A change the user makes in the open editor: the current cell reads the typed text (a list
    ''' editor's item as its value) until it is stored, and the row's first change raises EditRow.
    ''' </summary>
    Private Sub Editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextEditor.MaskedTextChanged, CalendarEditor.DateCommitted, RowModel.TextChanged, ColumnModel.TextChanged
        If Not _isEditing OrElse Not CType(sender, Control).Visible Then Return
        Dim combo As Global.SelraVex.Controls.ComboEditor = TryCast(sender, Global.SelraVex.Controls.ComboEditor)
        _currentCell.Formula = If(combo Is Nothing, CType(sender, Control).Text, combo.MapItem(combo.Text, False))
        _hasPendingEdit = True
        BeginEdit()
    End Sub

    ''' <summary>Stores what was typed in the open editor in the current cell; the editor stays open.</summary>
    Private Sub CommitEditor()
        If Not _hasPendingEdit Then Return
        _hasPendingEdit = False
        ChangeCellText(_currentCell.Row, _currentCell.Column, _currentCell.Formula)
    End Sub

    ''' <summary>Stores what was typed in the open editor in the current cell and closes the editor.</summary>
    Private Sub EndEditing()
        If Not _isEditing Then Return
        CommitEditor()
        _isEditing = False
        HideEditors(True)
    End Sub

    ''' <summary>
    ''' A check box cell is ticked by "1" or "True" (any case), as callers set it, or by the texts the
    ''' engine's paint takes for ticked.
    ''' </summary>
    Friend Shared Function IsTicked(ByVal text As String) As Boolean
        Return text = "1" OrElse UCase(text) = "TRUE" OrElse text = StringTable.GetString(38800) OrElse LCase(text) = StringTable.GetString(38806)
    End Function

    ''' <summary>Space on a check box cell: the cell switches between ticked and empty.</summary>
    Private Sub ToggleCheckBox(ByVal refocus As Boolean)
        ChangeCellText(_currentCell.Row, _currentCell.Column, If(IsTicked(_currentCell.Formula), "", StringTable.GetString(38800)))
        If refocus Then Focus()
    End Sub

    Private Sub EnsureComboEditor(ByVal col As Integer)
        If FindComboEditor(col) IsNot Nothing Then Return
        Dim editor As New Global.SelraVex.Controls.ComboEditor With {.Col = col, .Visible = False}
        AddHandler editor.TextChanged, AddressOf Editor_TextChanged
        AddHandler editor.KeyDown, AddressOf Editor_KeyDown
        Me.Controls.Add(editor)
    End Sub

    Private Sub RemoveCellControl(ByVal editor As Global.SelraVex.Controls.ComboEditor, ByVal keep As Boolean)
        Me.Controls.Remove(editor)
        If Not keep Then editor.Dispose()
    End Sub

#End Region

#Region "Sizes and positions"

    ''' <summary>Pixel height of a row: 0 when hidden; -1 stands for the default row height.</summary>
    Friend Function GetRowHeight(ByVal row As Integer) As Integer
        If Not _rowInfos(row).Visible Then Return 0
        If _rowInfos(row).RowHeight >= 0 Then Return _rowInfos(row).RowHeight
        Return If(_layout.RowHeightFactor = 0, CInt(_defaultRowHeight), _layout.RowHeightFactor)
    End Function

    ''' <summary>Pixel width of a column: 0 when hidden.</summary>
    Friend Function GetColumnWidth(ByVal col As Integer) As Integer
        Return If(_columnInfos(col).Visible, _columnInfos(col).CellWidth, 0)
    End Function

    ''' <summary>
    ''' The screen rectangle of a cell (of the whole merge when the cell starts one) in pane area:
    ''' odd areas are the frozen columns and even ones the scrolled columns; 1-2 the frozen rows,
    ''' 3-4 the scrolled rows and 5-6 the trailing rows.
    ''' </summary>
    Private Function GetCellRect(ByVal row As Integer, ByVal col As Integer, ByVal area As Integer) As NativeInterop.NativeMethods.Rect
        Dim rc As NativeInterop.NativeMethods.Rect
        Dim i, lastRow, lastCol As Integer
        Dim m As Integer = BinarySearchMerge(row, col)
        lastRow = row : lastCol = col
        If m >= 0 Then lastRow = _mergedRanges(m).EndColumn : lastCol = _mergedRanges(m).EndRow
        If area Mod 2 = 1 Then
            rc.Left = _borderWidth
            For i = 0 To col - 1 : rc.Left += GetColumnWidth(i) : Next
        Else
            rc.Left = ScrollAreaStart + _borderWidth
            For i = FirstScrollableColumn To col - 1 : rc.Left += GetColumnWidth(i) : Next
            For i = col To FirstScrollableColumn - 1 : rc.Left -= GetColumnWidth(i) : Next
        End If
        Select Case (area + 1) \ 2
            Case 1
                rc.Top = _borderWidth
                For i = 0 To row - 1 : rc.Top += GetRowHeight(i) : Next
            Case 2
                rc.Top = ScrollAreaTop + _borderWidth
                For i = _scrollRowStart To row - 1 : rc.Top += GetRowHeight(i) : Next
                For i = row To _scrollRowStart - 1 : rc.Top -= GetRowHeight(i) : Next
            Case Else
                rc.Top = ClientSize.Height - _borderWidth - Rendering.GridHelpers.ChooseInt(HasHorizontalScroll, HScrollBar.Height, 0)
                For i = row To _layout.MaxColumn : rc.Top -= GetRowHeight(i) : Next
        End Select
        rc.Right = rc.Left : rc.Bottom = rc.Top
        For i = col To lastCol : rc.Right += GetColumnWidth(i) : Next
        For i = row To lastRow : rc.Bottom += GetRowHeight(i) : Next
        Return rc
    End Function

    ''' <summary>The pane (1 to 6, as in GetCellRect) a cell is shown in; 0 when it is scrolled out of view.</summary>
    Private Function CellArea(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim band As Integer
        If row >= _layout.MinColumn AndAlso row < _layout.MinColumn + FrozenRowCount Then
            band = 1
        ElseIf row >= _scrollRowStart AndAlso row < _scrollRowStart + _scrollRowCount Then
            band = 3
        ElseIf row > _layout.MaxColumn - FrozenTailCount AndAlso row >= _layout.MinColumn Then
            band = 5
        Else
            Return 0
        End If
        If col >= _layout.MinRow AndAlso col < _layout.MinRow + FrozenColumnCount Then Return band
        If col >= FirstScrollableColumn AndAlso col < FirstScrollableColumn + ScrollableColumnCount Then Return band + 1
        Return 0
    End Function

    ''' <summary>The rows on screen (X) with their top edges (Y): fixed and frozen, scrolled, trailing.</summary>
    Private Function VisibleRows() As List(Of Point)
        Dim list As New List(Of Point)
        Dim i As Integer
        If FrozenRowPositions Is Nothing Then Return list
        For i = 0 To Math.Min(UBound(FrozenRowPositions), _layout.MinColumn + FrozenRowCount - 1) : list.Add(New Point(i, FrozenRowPositions(i))) : Next
        For i = 1 To _scrollRowCount : list.Add(New Point(_scrollRowStart + i - 1, ScrollableRowOffsets(i))) : Next
        For i = 0 To Math.Min(UBound(TrailingRowPositions), FrozenTailCount - 1) : list.Add(New Point(_layout.MaxColumn - FrozenTailCount + 1 + i, TrailingRowPositions(i))) : Next
        Return list
    End Function

    ''' <summary>The columns on screen (X) with their left edges (Y): fixed and frozen, then scrolled.</summary>
    Private Function VisibleColumns() As List(Of Point)
        Dim list As New List(Of Point)
        Dim i As Integer
        If FrozenColumnPositions Is Nothing Then Return list
        For i = 0 To Math.Min(UBound(FrozenColumnPositions), _layout.MinRow + FrozenColumnCount - 1) : list.Add(New Point(i, FrozenColumnPositions(i))) : Next
        For i = 1 To ScrollableColumnCount : list.Add(New Point(FirstScrollableColumn + i - 1, ScrollableColumnOffsets(i))) : Next
        Return list
    End Function

    ''' <summary>The row and column at client point (x, y); -1 where the point is on none.</summary>
    Private Sub PointToCell(ByVal x As Integer, ByVal y As Integer, ByRef row As Integer, ByRef col As Integer)
        row = -1 : col = -1
        For Each p As Point In VisibleRows()
            If y >= p.Y AndAlso y < p.Y + GetRowHeight(p.X) Then row = p.X : Exit For
        Next
        For Each p As Point In VisibleColumns()
            If x >= p.Y AndAlso x < p.Y + GetColumnWidth(p.X) Then col = p.X : Exit For
        Next
    End Sub

    ''' <summary>Sets the four bounds of range; the engine's row bounds are MinCol/EndColumn.</summary>
    Private Sub SetRange(ByRef range As CellRange, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        range.MinCol = row1 : range.MinRow = col1 : range.EndColumn = row2 : range.EndRow = col2
    End Sub

    Private Sub SetCurrentCell(ByVal row As Integer, ByVal col As Integer)
        LoadCellData(row, col, _currentCell, False, True)
    End Sub

#End Region

#Region "Painting"

    ''' <summary>
    ''' Paints the whole grid into the back buffer (the fixed cells, then the six panes of data
    ''' cells) and shows it with the selection overlay.
    ''' </summary>
    Private Sub Redraw()
        Dim clip As Integer
        Dim lastScrollRow As Integer = _scrollRowStart + _scrollRowCount - 1
        Dim lastScrollCol As Integer = FirstScrollableColumn + ScrollableColumnCount - 1
        Dim lastFrozenCol As Integer = _layout.MinRow + FrozenColumnCount - 1
        _selectionRedrawn = True
        If Not _isReady OrElse _bufferDc = 0 Then Return
        Rendering.GridHelpers.FillRectangleByRect(_bufferDc, 0, 0, ClientSize.Width, ClientSize.Height, ColorTranslator.ToWin32(_appearance.BackColorBkg))
        clip = NativeInterop.NativeMethods.CreateRectRgn(0, 0, ClientSize.Width, ClientSize.Height)
        For Each r As Point In VisibleRows()
            For Each c As Point In VisibleColumns()
                If r.X < _layout.MinColumn OrElse c.X < _layout.MinRow Then DrawCell(r.X, c.X, c.Y, r.Y, clip)
            Next
        Next
        NativeInterop.NativeMethods.DeleteObject(clip)
        PaintCellRange(_layout.MinColumn, _layout.MinRow, _layout.MinColumn + FrozenRowCount - 1, lastFrozenCol, 1)
        PaintCellRange(_layout.MinColumn, FirstScrollableColumn, _layout.MinColumn + FrozenRowCount - 1, lastScrollCol, 2)
        PaintCellRange(_scrollRowStart, _layout.MinRow, lastScrollRow, lastFrozenCol, 3)
        PaintCellRange(_scrollRowStart, FirstScrollableColumn, lastScrollRow, lastScrollCol, 4)
        PaintCellRange(_layout.MaxColumn - FrozenTailCount + 1, _layout.MinRow, _layout.MaxColumn, lastFrozenCol, 5)
        PaintCellRange(_layout.MaxColumn - FrozenTailCount + 1, FirstScrollableColumn, _layout.MaxColumn, lastScrollCol, 6)
        PaintFrame()
        ShowBuffer()
    End Sub

    ''' <summary>Paints one cell again; a fixed cell repaints the grid.</summary>
    Private Sub RefreshCell(ByVal cell As CellInfo)
        Dim area As Integer = CellArea(cell.Row, cell.Column)
        If Not _isReady OrElse _bufferDc = 0 Then Return
        If area = 0 OrElse cell.Row < _layout.MinColumn OrElse cell.Column < _layout.MinRow Then
            Redraw()
        Else
            PaintCellRange(cell.Row, cell.Column, cell.Row, cell.Column, area)
            ShowBuffer()
        End If
    End Sub

    ''' <summary>Copies the back buffer to the window, with the selection overlay.</summary>
    Private Sub ShowBuffer()
        Dim hdc As Integer
        UpdateSelectionRectangle()
        If _bufferDc = 0 OrElse Not IsHandleCreated Then Return
        hdc = NativeInterop.NativeMethods.GetDC(Handle.ToInt32())
        PaintSelectionOverlay(New IntPtr(hdc), 0, 0, ClientSize.Width, ClientSize.Height)
        NativeInterop.NativeMethods.ReleaseDC(Handle.ToInt32(), hdc)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ShowBuffer()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        RefreshLayout()
    End Sub

    ' The cell a drag or Shift+click selects from, the cell the pointer was last over, and where
    ' the pointer would stand for a size of 0 while a column or row is resized.
    Private _anchorRow, _anchorCol, _hoverRow, _hoverCol, _resizeOrigin As Integer

    ''' <summary>
    ''' A left press on a header border starts the engine's resize tracking, as AllowUserResizing
    ''' allows; a left press on a column's header cell sorts it (SortColumn checks AllowUserSort); a
    ''' press on a body cell makes it the current cell and a left one starts selecting from it, or
    ''' with Shift selects from the active cell to it.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Only a left click edits: another button closes the open editor before the MouseDown handlers.
        If e.Button <> MouseButtons.Left Then EndEditing()
        RaiseEvent MouseDown(Me, e)
        HideTooltip()
        Dim hit As Cell = HitTest(e.X, e.Y)
        Dim isColumn As Boolean
        Dim border As Integer = ResizeBorderAt(e.X, e.Y, isColumn)
        If e.Button = MouseButtons.Left AndAlso border >= 0 Then
            If isColumn Then
                ColumnSplitIndex = border : _clickedRange = ClickedRangeEnum.ResizeColumn : _resizeOrigin = e.X - GetColumnWidth(border)
                BeginColumnResize()
            Else
                RowSplitIndex = border : _clickedRange = ClickedRangeEnum.ResizeRow : _resizeOrigin = e.Y - GetRowHeight(border)
                BeginRowResize()
            End If
            Return
        End If
        If e.Button = MouseButtons.Left AndAlso hit IsNot Nothing AndAlso hit.Row < FixedRows AndAlso hit.Col >= FixedCols Then SortColumn(hit.Col)
        If hit IsNot Nothing AndAlso hit.Row >= FixedRows AndAlso hit.Col >= FixedCols Then
            _hoverRow = hit.Row : _hoverCol = hit.Col
            If e.Button = MouseButtons.Left AndAlso (ModifierKeys And Keys.Shift) <> 0 Then
                _anchorRow = _currentCell.Row : _anchorCol = _currentCell.Column
                _layout.IsSelecting = True
                MoveCell(_anchorRow, _anchorCol, hit.Row, hit.Col, _anchorRow, _anchorCol)
                _layout.IsSelecting = False
                Return
            End If
            _layout.IsSelecting = TryMoveCell(hit.Row, hit.Col, True) AndAlso e.Button = MouseButtons.Left
            _anchorRow = _currentCell.Row : _anchorCol = _currentCell.Column
            ' Another button leaves the cell current with no editor open.
            If e.Button <> MouseButtons.Left Then EndEditing()
            ' A click on a check box cell toggles it as Space does, through the same checks.
            Dim kind As Integer = hit.CellType
            If kind = 6 Then kind = _columnInfos(hit.Col).Kind2
            If kind = CellTypeEnum.CheckBox AndAlso e.Button = MouseButtons.Left Then ProcessKeyDown(New KeyEventArgs(Keys.Space))
        End If
        ' A hyperlink cell opens its text as the address, or the one the HyperLinkClick handler sets.
        If e.Button = MouseButtons.Left AndAlso HasFormulaAt(e.X, e.Y) Then
            Dim link As New HyperLinkClickEventArgs(hit.Row, hit.Col, hit.Text)
            RaiseEvent HyperLinkClick(Me, link)
            ' Where no program is registered to open the address (no browser), the click opens nothing.
            Try
                If link.URL <> "" Then Process.Start(link.URL)
            Catch ex As System.ComponentModel.Win32Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' While resizing, the line follows the pointer; while selecting, the selection reaches to the
    ''' cell under it; else a cell's comment shows while the pointer is over the cell, and the
    ''' pointer turns into a splitter over a border that can be dragged.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        RaiseEvent MouseMove(Me, e)
        Dim row, col As Integer
        Dim isColumn As Boolean
        If _clickedRange = ClickedRangeEnum.ResizeColumn OrElse _clickedRange = ClickedRangeEnum.ResizeRow Then
            TrackResize(If(_clickedRange = ClickedRangeEnum.ResizeColumn, e.X, e.Y) - _resizeOrigin)
            Return
        End If
        Cursor = If(ResizeBorderAt(e.X, e.Y, isColumn) < 0, Cursors.Default, If(isColumn, Cursors.VSplit, Cursors.HSplit))
        PointToCell(e.X, e.Y, row, col)
        If row = _hoverRow AndAlso col = _hoverCol Then Return
        _hoverRow = row : _hoverCol = col
        If _layout.IsSelecting AndAlso e.Button = MouseButtons.Left Then
            If row >= _layout.MinColumn AndAlso col >= _layout.MinRow Then MoveCell(_anchorRow, _anchorCol, row, col, _anchorRow, _anchorCol)
            Return
        End If
        HideTooltip()
        If row >= 0 AndAlso col >= 0 AndAlso e.Button = MouseButtons.None AndAlso ReadCell(row, col).Comment <> "" Then ShowTooltip(ReadCell(row, col).Comment, e.X, e.Y)
    End Sub

    ''' <summary>Ends a selection, or a resize, which gives the column or row its new size.</summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        RaiseEvent MouseUp(Me, e)
        _layout.IsSelecting = False
        If _clickedRange = ClickedRangeEnum.ResizeColumn Then
            _columnInfos(ColumnSplitIndex).CellWidth = TrackResize(e.X - _resizeOrigin)
            RaiseEvent ColWidthChange(Me, New ColWidthChangeEventArgs(ColumnSplitIndex, ColumnSplitIndex))
        ElseIf _clickedRange = ClickedRangeEnum.ResizeRow Then
            _rowInfos(RowSplitIndex).RowHeight = CShort(TrackResize(e.Y - _resizeOrigin))
            RaiseEvent RowHeightChange(Me, New RowHeightChangeEventArgs(RowSplitIndex, RowSplitIndex))
        Else
            Return
        End If
        If ColumnSplitIndex >= _layout.MinRow OrElse RowSplitIndex >= _layout.MinColumn Then NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
        SetTrackingMode(False)
        GetPaintSurface().Visible = False
        ColumnSplitIndex = -1 : RowSplitIndex = -1 : _clickedRange = ClickedRangeEnum.None
        RefreshLayout()
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        HideTooltip()
        _hoverRow = -1
    End Sub

    ''' <summary>
    ''' The column whose right border is within 2 pixels of the point in the header rows, or the row
    ''' whose bottom border is in the header columns, as AllowUserResizing allows; -1 for none.
    ''' </summary>
    Private Function ResizeBorderAt(ByVal x As Integer, ByVal y As Integer, ByRef isColumn As Boolean) As Integer
        Dim row, col As Integer
        PointToCell(x, y, row, col)
        isColumn = row >= 0 AndAlso row < _layout.MinColumn
        If isColumn AndAlso (_layout.ColumnResizeMode And ResizeEnum.Columns) <> 0 Then
            For Each p As Point In VisibleColumns()
                If GetColumnWidth(p.X) > 0 AndAlso Math.Abs(x - p.Y - GetColumnWidth(p.X)) <= 2 Then Return p.X
            Next
        ElseIf Not isColumn AndAlso col >= 0 AndAlso col < _layout.MinRow AndAlso (_layout.ColumnResizeMode And ResizeEnum.Rows) <> 0 Then
            For Each p As Point In VisibleRows()
                If GetRowHeight(p.X) > 0 AndAlso Math.Abs(y - p.Y - GetRowHeight(p.X)) <= 2 Then Return p.X
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Moves the line BeginColumnResize or BeginRowResize drew to the size given, kept within the
    ''' room they measured, and shows the size; returns the size.
    ''' </summary>
    Private Function TrackResize(ByVal size As Integer) As Integer
        Dim drawn As Boolean = ColumnSplitIndex >= _layout.MinRow OrElse RowSplitIndex >= _layout.MinColumn
        size = Math.Max(0, Math.Min(size, SplitterPosition))
        If drawn Then NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds)
        If _clickedRange = ClickedRangeEnum.ResizeColumn Then
            ClipBounds.Right = ClipBounds.Left + 1 + size
            ShowSizeTooltip(size, False, Cursor.Position.X, Cursor.Position.Y - 30)
        Else
            ClipBounds.Bottom = ClipBounds.Top + 1 + size
            ShowSizeTooltip(size, True, Cursor.Position.X, Cursor.Position.Y - 30)
        End If
        If drawn Then NativeInterop.NativeMethods.DrawFocusRect(_bufferDc, ClipBounds) : ShowBuffer()
        Return size
    End Function

    ''' <summary>Hides the comment ShowTooltip shows.</summary>
    Private Sub HideTooltip()
        If Not _tooltipVisible Then Return
        _tooltipVisible = False
        GetPaintSurface().Visible = False
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        RaiseEvent Click(Me, e)
    End Sub

    ' The arrow keys move the current cell; other keys may start editing it.
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        RaiseEvent KeyDown(Me, e)
        Dim row As Integer = _currentCell.Row, col As Integer = _currentCell.Column
        If ProcessNavigationKey(e, row, col, False) Then
            TryMoveCell(row, col, True)
        Else
            ProcessKeyDown(e)
        End If
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    ' Leaving the grid stores the open editor's text.
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        EndEditing()
        MyBase.OnLeave(e)
    End Sub

    ' Enter, Tab, the up and down keys, and Left and Right at the start and the end of the text, in a
    ' cell editor store its text and move on or extend the selection as ProcessNavigationKey directs,
    ' as the same keys do on the grid; Esc closes the editor and drops what was typed.
    Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextEditor.EditorKeyDown, CalendarEditor.KeyRouted, RowModel.KeyDown, ColumnModel.KeyDown
        Dim row As Integer = _currentCell.Row, col As Integer = _currentCell.Column
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Tab, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Left, Keys.Right
                Dim box As TextBoxBase = EditorTextBox(CType(sender, Control))
                If box IsNot Nothing AndAlso ((e.KeyCode = Keys.Left AndAlso box.SelectionStart > 0) OrElse (e.KeyCode = Keys.Right AndAlso box.SelectionStart + box.SelectionLength < box.TextLength)) Then Return
                If ProcessNavigationKey(e, row, col, False) Then TryMoveCell(row, col, True) Else EndEditing()
                e.Handled = True
            Case Keys.Escape
                _isEditing = False
                HideEditors(True)
                SetCurrentCell(row, col)
                e.Handled = True
        End Select
    End Sub

    ' A click of another button than the left one on the open text editor is the grid's, where it fell.
    ' The text box would open its own menu as the button comes up: with no menu of the grid's to show
    ' there, it gets an empty one.
    Private Sub Editor_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TextEditor.TextBoxMouseDown
        If e.Button = MouseButtons.Left Then Return
        If ContextMenuStrip Is Nothing Then CType(sender, Control).ContextMenu = New ContextMenu()
        Dim p As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseDown(New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta))
    End Sub

    ''' <summary>The text box a cell editor types into.</summary>
    Private Shared Function EditorTextBox(ByVal editor As Control) As TextBoxBase
        For Each box As Control In editor.Controls
            If TypeOf box Is TextBoxBase Then Return CType(box, TextBoxBase)
        Next
        Return Nothing
    End Function

    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar.ValueChanged
        If _isUpdating Then Return
        _scrollRowStart = _layout.MinColumn + FrozenRowCount + VScrollBar.Value
        RefreshLayout()
        FollowEditor()
    End Sub

    Private Sub HScrollBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar.ValueChanged
        If _isUpdating Then Return
        FirstScrollableColumn = _layout.MinRow + FrozenColumnCount + HScrollBar.Value
        RefreshLayout()
        FollowEditor()
    End Sub

    ''' <summary>
    ''' After a scroll the open editor stores what was typed and stands over its cell again, with the
    ''' caret where it was; ActivateEditor leaves it hidden while the cell is out of view.
    ''' </summary>
    Private Sub FollowEditor()
        If Not _isEditing Then Return
        Dim editor As Control = VisibleEditor()
        Dim box As TextBoxBase = If(editor Is Nothing, Nothing, EditorTextBox(editor))
        Dim start As Integer = If(box Is Nothing, 0, box.SelectionStart), length As Integer = If(box Is Nothing, 0, box.SelectionLength)
        CommitEditor()
        ActivateEditor()
        If box IsNot Nothing AndAlso box.Parent.Visible Then box.Select(start, length)
    End Sub

    ' A wheel notch scrolls MouseWheelSpeed rows, within the vertical scroll bar's range.
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If Not HasVerticalScroll Then Return
        VScrollBar.Value = Math.Max(VScrollBar.Minimum, Math.Min(VScrollBar.Maximum - VScrollBar.LargeChange + 1, VScrollBar.Value - e.Delta * MouseWheelSpeed \ 120))
    End Sub

    ''' <summary>The comment marker: a small triangle in the cell's top right corner; style 1 adds a dark edge.</summary>
    Private Sub DrawCommentMark(ByVal bounds As NativeInterop.NativeMethods.Rect, ByVal style As Integer)
        Dim i As Integer
        For i = 0 To 4
            Rendering.GridHelpers.DrawLine(_bufferDc, bounds.Right - 6 + i, bounds.Top + i, bounds.Right - 1, bounds.Top + i, ColorTranslator.ToWin32(_appearance.CommentIndicatorColor), 1, 0, True)
        Next
        If style = 1 Then Rendering.GridHelpers.DrawLine(_bufferDc, bounds.Right - 6, bounds.Top, bounds.Right - 1, bounds.Top + 5, ColorTranslator.ToWin32(SystemColors.ControlDark), 1, 0, True)
    End Sub

#End Region

#Region "Cells"

    ''' <summary>
    ''' The text a cell shows before number and date formats. The list editor stores the text of
    ''' the item chosen, so this is the stored text itself.
    ''' </summary>
    Private Function FormatCellText(ByVal row As Integer, ByVal col As Integer, ByVal flags As Byte, ByVal text As String) As String
        Dim combo As Global.SelraVex.Controls.ComboEditor = If(col > 0, FindComboEditor(col), Nothing)
        Return If(combo Is Nothing, text, combo.MapItem(text, True))
    End Function

    Private Function GetCellBackColor(ByVal cell As CellInfo) As Color
        If (_styleTable(cell.StyleIndex).BoxLeft And 32) <> 0 Then Return _styleTable(cell.StyleIndex).BoxForeColor
        If cell.Row < _layout.MinColumn OrElse cell.Column < _layout.MinRow Then Return _appearance.FixedBackColor
        Return _appearance.BackColor
    End Function

    Private Function GetCellFont(ByVal row As Integer, ByVal col As Integer) As Font
        Dim cell As CellInfo
        LoadCellData(row, col, cell, True, False)
        With _fontTable(cell.FontIndex)
            Return New Font(.FontName, .FontSize, CType(.FontStyleBits And 15, FontStyle))
        End With
    End Function

    Private Sub SetCellFont(ByVal row As Integer, ByVal col As Integer, ByVal value As Font)
        Dim style, font As Short
        ReadCellStyleAndFont(row, col, style, font)
        SetCellStyleAndFont(row, col, style, GetFontIndex(value))
    End Sub

    ''' <summary>The index of an equal entry of the style table, which gets one added when there is none.</summary>
    Private Function GetStyleIndex(ByVal style As CellStyle2) As Short
        Dim i As Integer
        For i = 0 To UBound(_styleTable)
            If _styleTable(i).Equals(style) Then Return CShort(i)
        Next
        ReDim Preserve _styleTable(i)
        _styleTable(i) = style
        Return CShort(i)
    End Function

    Private Function GetFormatString(ByVal index As Byte) As String
        Return If(index < _formatStrings.Count, _formatStrings(index), "")
    End Function

    ''' <summary>The FormatIndex of a format string, which joins the list when it is new.</summary>
    Private Function ParseColumnFormat(ByVal format As String) As Byte
        Dim i As Integer = _formatStrings.IndexOf(format)
        If i < 0 Then
            i = _formatStrings.Count
            _formatStrings.Add(format)
        End If
        Return CByte(i)
    End Function

    ''' <summary>Empties a cell: text, comment, tag, style, font, type and chart; a merge stays.</summary>
    Private Sub ResetCell(ByRef cell As CellInfo)
        If (cell.Flags And 32) <> 0 Then RemoveChart(cell.Row, cell.Column)
        cell.Formula = "" : cell.Comment = "" : cell.Tag = ""
        cell.StyleIndex = 0 : cell.FontIndex = 0 : cell.BarcodeType = 0
        cell.Flags = CByte((cell.Flags And 128) Or 6)
        StoreCell(cell, True)
    End Sub

    Private Sub RemoveChart(ByVal row As Integer, ByVal col As Integer)
        For i As Integer = _charts.Count To 1 Step -1
            If CType(_charts(i), Chart).Row = row AndAlso CType(_charts(i), Chart).Col = col Then _charts.Remove(i)
        Next
    End Sub

    ''' <summary>Hands a chart the texts of its data range.</summary>
    Friend Sub LoadChartData(ByVal target As Chart)
        Dim texts(target.LastRow - target.FirstRow, target.LastCol - target.FirstCol) As String
        For r As Integer = 0 To UBound(texts, 1)
            For c As Integer = 0 To UBound(texts, 2)
                GetCellDisplayText(target.FirstRow + r, target.FirstCol + c, texts(r, c))
            Next
        Next
        target.SetData(texts)
    End Sub

    Friend Function IsChartCell(ByVal row As Integer, ByVal col As Integer) As Boolean
        Return (ReadCell(row, col).Flags And 32) <> 0
    End Function

    Friend Function HasCellImage(ByVal row As Integer, ByVal col As Integer) As Boolean
        Return (ReadCell(row, col).Flags And 64) <> 0
    End Function

    ''' <summary>Style bit 128 keeps a cell off the printed page.</summary>
    Friend Function IsCellPrintable(ByVal row As Integer, ByVal col As Integer) As Boolean
        Return (ReadStyle(row, col).BoxLeft And 128) = 0
    End Function

    ''' <summary>A picture or a chart is drawn over its cell's whole range.</summary>
    Friend Function IsFloatingCell(ByVal row As Integer, ByVal col As Integer) As Boolean
        Return (ReadCell(row, col).Flags And 96) <> 0
    End Function

#End Region

#Region "Merges"

    ''' <summary>The merge that covers or starts at the cell, or -1.</summary>
    Private Function MergeAt(ByVal row As Integer, ByVal col As Integer) As Integer
        If _cellHandles(col, row).ToInt64() < 0 Then Return FindMergeIndex(row, col)
        If (ReadCell(row, col).Flags And 128) <> 0 Then Return BinarySearchMerge(row, col)
        Return -1
    End Function

    Friend Function IsMergedCell(ByVal row As Integer, ByVal col As Integer) As Boolean
        Return MergeAt(row, col) >= 0
    End Function

    Friend Function MergeTopRow(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim m As Integer = MergeAt(row, col)
        Return If(m < 0, row, _mergedRanges(m).MinCol)
    End Function

    Friend Function MergeBottomRow(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim m As Integer = MergeAt(row, col)
        Return If(m < 0, row, _mergedRanges(m).EndColumn)
    End Function

    Friend Function MergeLeftCol(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim m As Integer = MergeAt(row, col)
        Return If(m < 0, col, _mergedRanges(m).MinRow)
    End Function

    Friend Function MergeRightCol(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim m As Integer = MergeAt(row, col)
        Return If(m < 0, col, _mergedRanges(m).EndRow)
    End Function

    ''' <summary>
    ''' Merges the cells of the range (merge True) or undoes every merge in it. A merge keeps the
    ''' first cell's data and frees the others: the cells below the first one are marked -2, those
    ''' to its right -3 and the rest -1. It fails on a read-only grid, on locked cells and, when
    ''' merging, where the range meets a merge; showMessages then tells why.
    ''' </summary>
    Friend Function MergeCells(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal merge As Boolean, ByVal showMessages As Boolean, ByVal redraw As Boolean) As Boolean
        Dim range As CellRange
        Dim cell As CellInfo
        Dim kept As New List(Of CellRange)
        Dim r, c, message As Integer
        SetRange(range, row1, col1, row2, col2)
        ExpandToMerges(range)
        If range.MinCol < 0 OrElse range.MinRow < 0 OrElse range.EndColumn > _layout.MaxColumn OrElse range.EndRow > _layout.MaxRow Then Return False
        Dim meets = Function(m As CellRange) (m.EndColumn > 0 OrElse m.EndRow > 0) AndAlso m.MinCol <= range.EndColumn AndAlso m.EndColumn >= range.MinCol AndAlso m.MinRow <= range.EndRow AndAlso m.EndRow >= range.MinRow
        If _layout.IsProtected OrElse _layout.IsReadOnly Then message = 5
        For r = range.MinCol To range.EndColumn
            For c = range.MinRow To range.EndRow
                If _rowInfos(r).Locked OrElse (_columnInfos(c).Alignment And 16) <> 0 OrElse (ReadStyle(r, c).BoxLeft And 16) <> 0 Then message = 5
            Next
        Next
        If message = 0 AndAlso merge AndAlso Array.Exists(_mergedRanges, Function(m) meets(m)) Then message = 7
        If message <> 0 Then
            lastMessage = Rendering.GridHelpers.ErrorMessages(message)
            If showMessages Then MsgBox(lastMessage, MsgBoxStyle.Exclamation)
            Return False
        End If
        For Each m As CellRange In _mergedRanges
            If merge OrElse Not meets(m) Then
                If m.EndColumn > 0 OrElse m.EndRow > 0 Then kept.Add(m)
            Else
                For r = m.MinCol To m.EndColumn
                    For c = m.MinRow To m.EndRow
                        If r > m.MinCol OrElse c > m.MinRow Then _cellHandles(c, r) = IntPtr.Zero
                    Next
                Next
                LoadCellData(m.MinCol, m.MinRow, cell, False, True)
                cell.Flags = CByte(cell.Flags And 127)
                StoreCell(cell, False)
            End If
        Next
        If merge AndAlso (range.EndColumn > range.MinCol OrElse range.EndRow > range.MinRow) Then
            For r = range.MinCol To range.EndColumn
                For c = range.MinRow To range.EndRow
                    If r > range.MinCol OrElse c > range.MinRow Then
                        If _cellHandles(c, r).ToInt64() > 0 Then Messages.MessageTable.FreeBlock(_cellHeap, _cellHandles(c, r))
                        _cellHandles(c, r) = New IntPtr(If(c = range.MinRow, -2, If(r = range.MinCol, -3, -1)))
                    End If
                Next
            Next
            LoadCellData(range.MinCol, range.MinRow, cell, False, True)
            cell.Flags = CByte(cell.Flags Or 128)
            StoreCell(cell, False)
            kept.Add(range)
        End If
        _mergedRanges = If(kept.Count = 0, New CellRange(0) {}, kept.ToArray())
        SortMergedRanges()
        If redraw Then RefreshLayout()
        Return True
    End Function

    ''' <summary>After a load: an empty merge list holds the single all-zero range, and the list is sorted.</summary>
    Private Sub DoInitSinglCellMerge()
        If _mergedRanges Is Nothing OrElse _mergedRanges.Length = 0 Then ReDim _mergedRanges(0)
        SortMergedRanges()
    End Sub

#End Region

#Region "Clipboard"

    Private Shared Sub CopyHeader(ByRef target As PasteHeader, ByVal source As IntPtr, ByVal length As Integer)
        target = CType(Runtime.InteropServices.Marshal.PtrToStructure(source, GetType(PasteHeader)), PasteHeader)
    End Sub

    Private Shared Sub CopyCellRecord(ByRef target As CellRecord, ByVal source As IntPtr, ByVal length As Integer)
        target = CType(Runtime.InteropServices.Marshal.PtrToStructure(source, GetType(CellRecord)), CellRecord)
    End Sub

    Private Shared Sub CopyChartRecord(ByRef target As ChartRecord, ByVal source As IntPtr, ByVal length As Integer)
        target = CType(Runtime.InteropServices.Marshal.PtrToStructure(source, GetType(ChartRecord)), ChartRecord)
    End Sub

    Private Shared Sub CopyColor(ByRef target As ColorRecord, ByVal source As IntPtr, ByVal length As Integer)
        target = CType(Runtime.InteropServices.Marshal.PtrToStructure(source, GetType(ColorRecord)), ColorRecord)
    End Sub

    Private Shared Sub CopyRange(ByRef target As CellRange, ByVal source As IntPtr, ByVal length As Integer)
        target = CType(Runtime.InteropServices.Marshal.PtrToStructure(source, GetType(CellRange)), CellRange)
    End Sub

    Private Shared Sub CopyInteger(ByRef target As Integer, ByVal source As IntPtr, ByVal length As Integer)
        target = Runtime.InteropServices.Marshal.ReadInt32(source)
    End Sub

    Private Shared Sub CopyIntegers(ByVal target() As Integer, ByVal source As IntPtr, ByVal length As Integer)
        Runtime.InteropServices.Marshal.Copy(source, target, 0, length \ 4)
    End Sub

    Private Shared Sub CopyText(ByRef target As String, ByVal source As IntPtr, ByVal length As Integer)
        target = Runtime.InteropServices.Marshal.PtrToStringAnsi(source, length)
    End Sub

    Private Shared Function ToColor(ByVal record As ColorRecord) As Color
        If record.IsKnownColor Then Return Color.FromKnownColor(CType(record.ColorValue, KnownColor))
        Return Color.FromArgb(record.ColorValue)
    End Function

    ''' <summary>
    ''' Pastes an HTML table (as spreadsheets put it on the clipboard) from the cell on: the texts
    ''' and the styles of the cells, a cell's own style before its class's.
    ''' </summary>
    Private Function PasteHtml(ByVal row As Integer, ByVal col As Integer, ByVal selectCells As Boolean) As Boolean
        Const Options As System.Text.RegularExpressions.RegexOptions = System.Text.RegularExpressions.RegexOptions.Singleline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase
        Dim html As String = ConvertHtmlToText(Clipboard.GetText(TextDataFormat.Html))
        Dim classes As New Dictionary(Of String, CellFormat)(StringComparer.OrdinalIgnoreCase)
        Dim r As Integer = row
        Dim c, lastCol As Integer
        lastCol = col
        For Each rule As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(html, "\.([\w-]+)\s*\{([^}]*)\}", Options)
            classes(rule.Groups(1).Value) = ParseCellStyle(rule.Groups(2).Value)
        Next
        Dim rows = System.Text.RegularExpressions.Regex.Matches(html, "<tr[^>]*>(.*?)</tr>", Options)
        If rows.Count = 0 Then Return False
        For Each tr As System.Text.RegularExpressions.Match In rows
            c = col
            For Each td As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(tr.Groups(1).Value, "<td([^>]*)>(.*?)</td>", Options)
                If r <= _layout.MaxColumn AndAlso c <= _layout.MaxRow Then
                    Dim format As CellFormat = ParseCellStyle(System.Text.RegularExpressions.Regex.Match(td.Groups(1).Value, "style=[""']([^""']*)", Options).Groups(1).Value)
                    Dim own As CellFormat
                    If classes.TryGetValue(System.Text.RegularExpressions.Regex.Match(td.Groups(1).Value, "class=[""']?([\w-]+)", Options).Groups(1).Value, own) Then MergeMissingValues(format, own)
                    ChangeCellText(r, c, System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(System.Text.RegularExpressions.Regex.Replace(td.Groups(2).Value, "<br[^>]*>", vbCrLf, Options), "<[^>]*>", "")))
                    ApplyCellFormat(r, c, format)
                End If
                lastCol = Math.Max(lastCol, c)
                c += 1
            Next
            r += 1
        Next
        If selectCells Then Range(row, col, Math.Min(r - 1, _layout.MaxColumn), Math.Min(lastCol, _layout.MaxRow)).SelectCells()
        Redraw()
        Return True
    End Function

    ''' <summary>The settings of a CSS declaration list ("name:value;...").</summary>
    Private Function ParseCellStyle(ByVal css As String) As CellFormat
        Dim format As CellFormat
        For Each part As String In Split(css, ";")
            Dim pair() As String = Split(part, ":", 2)
            If UBound(pair) = 1 AndAlso Len(Trim(pair(1))) > 1 Then ApplyCellProperty(format, LCase(Trim(pair(0))), Trim(pair(1)).Trim(""""c, "'"c))
        Next
        Return format
    End Function

    ''' <summary>Gives a cell the font, colours, alignment and borders a parsed style sets.</summary>
    Private Sub ApplyCellFormat(ByVal row As Integer, ByVal col As Integer, ByRef format As CellFormat)
        Dim style As CellStyle2 = ReadStyle(row, col)
        Dim font As Font = GetCellFont(row, col)
        Dim fontStyle As FontStyle = font.Style
        If (format.SecondFlags And 1) <> 0 Then style.BoxBackColor = format.SecondValueA
        If (format.SecondFlags And 2) <> 0 Then style.BoxForeColor = format.SecondValueB : style.BoxLeft = CByte(style.BoxLeft Or 32)
        If (format.SecondFlags And 4) <> 0 Then style.BoxLeft = CByte((style.BoxLeft And Not 3) Or format.SecondValueC)
        If (format.SecondFlags And 8) <> 0 Then style.BoxLeft = CByte((style.BoxLeft And Not 12) Or format.SecondValueD)
        If (format.SecondFlags And 16) <> 0 Then style.BoxTop = SetBits(style.BoxTop, 0, format.SecondValueE)
        If (format.SecondFlags And 32) <> 0 Then style.BoxTop = SetBits(style.BoxTop, 2, format.SecondValueF)
        If (format.SecondFlags And 64) <> 0 Then style.BoxTop = SetBits(style.BoxTop, 4, format.SecondValueG)
        If (format.SecondFlags And 128) <> 0 Then style.BoxTop = SetBits(style.BoxTop, 6, format.SecondValueH)
        If (format.FirstFlags And 2) <> 0 Then fontStyle = If(format.FirstValueA, fontStyle Or FontStyle.Bold, fontStyle And Not FontStyle.Bold)
        If (format.FirstFlags And 4) <> 0 Then fontStyle = If(format.FirstValueB, fontStyle Or FontStyle.Italic, fontStyle And Not FontStyle.Italic)
        If (format.FirstFlags And 16) <> 0 Then fontStyle = If(format.FirstValueE, fontStyle Or FontStyle.Underline, fontStyle And Not FontStyle.Underline)
        font = New Font(If((format.FirstFlags And 8) <> 0, format.FirstValueD, font.Name), If((format.FirstFlags And 1) <> 0 AndAlso format.FirstValueC > 0, format.FirstValueC, font.Size), fontStyle)
        SetCellStyleAndFont(row, col, GetStyleIndex(style), GetFontIndex(font))
    End Sub

#End Region

#Region "Cell heap"

    Private Shared Sub MoveMemoryShort(ByRef target As Short, ByVal source As IntPtr, ByVal length As Integer)
        target = Runtime.InteropServices.Marshal.ReadInt16(source)
    End Sub

    Private Shared Sub MoveMemoryByte(ByRef target As Byte, ByVal source As IntPtr, ByVal length As Integer)
        target = Runtime.InteropServices.Marshal.ReadByte(source)
    End Sub

    Private Shared Sub MoveMemoryBytes(ByVal target() As Byte, ByVal source As IntPtr, ByVal length As Integer)
        Runtime.InteropServices.Marshal.Copy(source, target, 0, length)
    End Sub

    Private Shared Sub MoveMemory(ByVal target() As UShort, ByVal source() As Byte, ByVal length As Integer)
        Buffer.BlockCopy(source, 0, target, 0, length)
    End Sub

#End Region

#Region "XML layout"

    Private Sub AddXmlNode(ByVal document As Xml.XmlDocument, ByVal parent As Xml.XmlElement, ByVal name As String, ByVal text As String)
        Dim element As Xml.XmlNode = parent.AppendChild(document.CreateElement(name))
        If Len(text) > 0 Then element.InnerText = text
    End Sub

    ''' <summary>A colour as HTML gives it: a known colour by its name, any other as #RRGGBB.</summary>
    Private Sub AddXmlColorNode(ByVal document As Xml.XmlDocument, ByVal parent As Xml.XmlElement, ByVal name As String, ByVal value As Color)
        AddXmlNode(document, parent, name, ColorTranslator.ToHtml(value))
    End Sub

    Private Function ReadColorFromXml(ByVal element As Xml.XmlElement) As Color
        Return ColorTranslator.FromHtml(element.InnerText)
    End Function

    ''' <summary>A font in the attributes ReadFontFromXml reads.</summary>
    Private Sub AddXmlFontNode(ByVal document As Xml.XmlDocument, ByVal parent As Xml.XmlElement, ByVal name As String, ByVal value As Font)
        Dim element As Xml.XmlElement = document.CreateElement(name)
        element.SetAttribute("facename", value.Name)
        element.SetAttribute("size", CStr(value.Size))
        element.SetAttribute("bold", If(value.Bold, "1", "0"))
        element.SetAttribute("italic", If(value.Italic, "1", "0"))
        element.SetAttribute("underline", If(value.Underline, "1", "0"))
        element.SetAttribute("strikethrough", If(value.Strikeout, "1", "0"))
        parent.AppendChild(element)
    End Sub

    Private Function CountNodes(ByVal node As Xml.XmlNode) As Integer
        Dim count As Integer = node.ChildNodes.Count
        For Each child As Xml.XmlNode In node.ChildNodes
            count += CountNodes(child)
        Next
        Return count
    End Function

    ''' <summary>The paper: kind and size in hundredths of an inch; nothing for an incomplete one.</summary>
    Private Sub ApplyPageSetup(ByVal paperKind As Integer, ByVal width As Single, ByVal height As Single)
        If paperKind = 0 OrElse width <= 0 OrElse height <= 0 Then Return
        Dim paper As New System.Drawing.Printing.PaperSize
        paper.Width = CInt(width)
        paper.Height = CInt(height)
        paper.RawKind = paperKind
        printSettings.PaperSize = paper
    End Sub

    ''' <summary>The paper element of the older layout: name, kind, width and height, as Grid.XmlWrite writes them.</summary>
    Private Sub ReadLegacyPageSetup(ByVal element As Xml.XmlElement)
        ApplyPageSetup(CInt(Val(element.Attributes(1).Value)), CSng(Val(element.Attributes(2).Value)), CSng(Val(element.Attributes(3).Value)))
        If printSettings.PaperSize IsNot Nothing Then printSettings.PaperSize.PaperName = element.Attributes(0).Value
    End Sub

#End Region

#Region "Data binding"

    ''' <summary>One column per property of the bound list from firstCol on, and a row per item.</summary>
    Private Sub BindGridHelper(ByVal updateFirstRowHeader As Boolean, ByVal firstCol As Integer)
        If HasNoDataSource Then
            RefreshLayout()
            Return
        End If
        Dim properties As System.ComponentModel.PropertyDescriptorCollection = _currencyManager.GetItemProperties()
        SetColumnCount(firstCol + properties.Count)
        For i As Integer = 0 To properties.Count - 1
            _columnInfos(firstCol + i).FieldIndex = i
            If updateFirstRowHeader Then ConfigureColumn(firstCol + i, properties(i))
        Next
        ResizeRows(_currencyManager.Count + _layout.MinColumn + Rendering.GridHelpers.ChooseInt(CanAddRows, 1, 0))
    End Sub

    Private Sub CurrencyManager_ItemChanged(ByVal sender As Object, ByVal e As ItemChangedEventArgs)
        If _isAddingRow Then Return
        ResizeRows(_currencyManager.Count + _layout.MinColumn + Rendering.GridHelpers.ChooseInt(CanAddRows, 1, 0))
        Redraw()
    End Sub

    Private Sub MetaData_Changed(ByVal sender As Object, ByVal e As EventArgs)
        RebindGrid()
    End Sub

    Private Sub CurrencyManager_PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not _isAddingRow AndAlso _currencyManager.Position + _layout.MinColumn <> _currentCell.Row Then TryMoveCell(_currencyManager.Position + _layout.MinColumn, _currentCell.Column, False)
    End Sub

#End Region

    ''' <summary>Shifts the letters and digits of a key along the 36 symbols, forwards or back.</summary>
    Private Function TransformKey(ByVal key As String, ByVal shift As Integer, ByVal forward As Boolean) As String
        Const Symbols As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim result As New System.Text.StringBuilder
        For Each ch As Char In key
            Dim i As Integer = Symbols.IndexOf(ch)
            result.Append(If(i < 0, ch, Symbols((i + If(forward, shift, 36 - shift Mod 36)) Mod 36)))
        Next
        Return result.ToString()
    End Function

End Class
End Namespace
