Namespace SelraVex
Partial Public Class Grid

    ' Row and column names are swapped in the engine: _layout.MaxColumn is the last row,
    ' _layout.MaxRow the last column, _layout.MinColumn the fixed-row count and _layout.MinRow the
    ' fixed-column count (GridRecords.vb).

    Private _tree As Tree

#Region "Size and layout"

    ''' <summary>Opens or closes the engine's drawing gate (paint, owner draw, editors) and its layout gate together.</summary>
    Public Property AutoRedraw As Boolean
        Get
            ' AutoRedraw reads back only _isReady. The setter writes the same value to both
            ' _isReady and _isDragging, so the two flags never differ after a set through this
            ' property.
            Return _isReady
        End Get
        Set(ByVal value As Boolean)
            _isDragging = value
            _isReady = value
            ' Only switching the gate back on rebuilds the layout, so every change made while it
            ' was off appears in one pass. Switching it off leaves what is on screen untouched.
            If value Then RefreshLayout()
        End Set
    End Property

    Public Property Rows As Integer
        Get
            ' MaxColumn holds the last row index, so a grid whose rows run 0 to 9 has MaxColumn 9
            ' and reports Rows = 10.
            Return _layout.MaxColumn + 1
        End Get
        Set(ByVal value As Integer)
            ' The setter hands ResizeRows a count, not a last index. AddItem, AllowNew and
            ' InsertRows grow the grid through the same call.
            ResizeRows(value)
        End Set
    End Property

    Public Property Cols As Integer
        Get
            ' Same shape as Rows: MaxRow is the last column index, so columns 0 to 4 give Cols =
            ' 5.
            Return _layout.MaxRow + 1
        End Get
        Set(ByVal value As Integer)
            ' Column count changes go through SetColumnCount, which InsertCols also uses before it
            ' shifts columns right.
            SetColumnCount(value)
        End Set
    End Property

    Public Property FixedRows As Integer
        Get
            Return _layout.MinColumn
        End Get
        Set(ByVal value As Integer)
            ' The fixed-row count is written straight into the layout and shown by the layout
            ' rebuild that follows.
            _layout.MinColumn = value
            RefreshLayout()
        End Set
    End Property

    Public Property FixedCols As Integer
        Get
            Return _layout.MinRow
        End Get
        Set(ByVal value As Integer)
            _layout.MinRow = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property FrozenBottomRows As Integer
        Set(ByVal value As Integer)
            ' The frozen bottom-row count is kept in _fixedCount. Like the other layout setters,
            ' it takes effect through RefreshLayout.
            _fixedCount = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property TopRow As Integer
        Set(ByVal value As Integer)
            ' Setting the first scrolled row stores it in _scrollRowStart, then rebuilds the
            ' layout so the view moves. There is no getter.
            _scrollRowStart = value
            RefreshLayout()
        End Set
    End Property

    Public Property DefaultRowHeight As Short
        Get
            ' A RowHeightFactor of 0 means none was set, so _defaultRowHeight is used. For
            ' example, factor 0 with default 20 reads 20. After setting 25 it reads 25, and
            ' setting 0 brings the fallback back.
            Return CShort(If(_layout.RowHeightFactor = 0, _defaultRowHeight, _layout.RowHeightFactor))
        End Get
        Set(ByVal value As Short)
            _layout.RowHeightFactor = value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>The font of font-table entry 0, which every cell without a font of its own uses.</summary>
    Public Shadows Property DefaultFont As Font
        Get
            ' Each read builds a new Font from table entry 0. Only the low four style bits are
            ' kept: Bold 1, Italic 2, Underline 4 and Strikeout 8 in FontStyle.
            Return New Font(_fontTable(0).FontName, _fontTable(0).FontSize, CType(_fontTable(0).FontStyleBits And 15, FontStyle))
        End Get
        Set(ByVal value As Font)
            _fontTable(0).FontName = value.Name
            _fontTable(0).FontSize = value.Size
            ' The same four-bit mask is applied on the way in, so Bold with Italic is stored as 3.
            ' Changing entry 0 restyles every cell that has no font of its own.
            _fontTable(0).FontStyleBits = CByte(value.Style And 15)
            RefreshLayout()
        End Set
    End Property

    Public Shadows WriteOnly Property BorderStyle As BorderStyleEnum
        Set(ByVal value As BorderStyleEnum)
            _layout.BorderMode = CByte(value)
            ' The drawn border width follows the style: Fixed3D takes 2 pixels, None 0, and every
            ' other value 1.
            _borderWidth = If(value = BorderStyleEnum.Fixed3D, 2, If(value = BorderStyleEnum.None, 0, 1))
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property ScrollBars As ScrollBarsEnum
        Set(ByVal value As ScrollBarsEnum)
            ' The enum is stored as a byte in the layout; the layout rebuild then places or
            ' removes the bars.
            _layout.ScrollBarMode = CByte(value)
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property FixedRowColStyle As FixedRowColStyleEnum
        Set(ByVal value As FixedRowColStyleEnum)
            _layout.AppearanceStyle = CByte(value)
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property ExtendLastCol As Boolean
        Set(ByVal value As Boolean)
            _extendLastColumn = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property DisplayFocusRect As Boolean
        Set(ByVal value As Boolean)
            _showFocusRect = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property HideGridLines As Boolean
        Set(ByVal value As Boolean)
            ' True stores grid-line mode 0 and False stores mode 1.
            _gridLineMode = If(value, 0, 1)
            RefreshLayout()
        End Set
    End Property

    ''' <summary>Row 0 and column 0 are drawn in bold.</summary>
    Public WriteOnly Property BoldFixedCell As Boolean
        Set(ByVal value As Boolean)
            _boldFixedCell = value
            RefreshLayout()
        End Set
    End Property

    Public Property DisplayRowNumber As Boolean
        Get
            Return _layout.DisplayRowNumber
        End Get
        Set(ByVal value As Boolean)
            _layout.DisplayRowNumber = value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>The number shown for the first data row.</summary>
    Public Property StartRowNumber As Integer
        Get
            Return _rowNumberOffset
        End Get
        Set(ByVal value As Integer)
            ' The row-number offset takes effect at the next layout rebuild, where numbered rows
            ' are laid out again.
            _rowNumberOffset = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property DisplayRowArrow As Boolean
        Set(ByVal value As Boolean)
            _showRowIndicator = value
            RefreshLayout()
        End Set
    End Property

    Public Property DrawMode As DrawModeEnum
        Get
            ' _ownerDrawMode is converted back to DrawModeEnum on each read; the setter stores the
            ' enum value as given.
            Return CType(_ownerDrawMode, DrawModeEnum)
        End Get
        Set(ByVal value As DrawModeEnum)
            _ownerDrawMode = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property EnableVisualStyles As Boolean
        Set(ByVal value As Boolean)
            ' The flag is pushed into three editors, the column model, the row model and the
            ' calendar editor, before the layout is rebuilt.
            GetColumnModel().EnableVisualStyles = value
            GetRowModel().EnableVisualStyles = value
            GetCalendarEditor().EnableVisualStyles = value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>The images drawn for checked and unchecked check-box cells.</summary>
    Public Property CheckedImage As Bitmap
        Get
            ' The checked image is kept in _calendarBitmap and the unchecked one in _arrowBitmap.
            ' The getters return the stored Bitmap objects themselves.
            Return _calendarBitmap
        End Get
        Set(ByVal value As Bitmap)
            _calendarBitmap = value
            RefreshLayout()
        End Set
    End Property

    Public Property UncheckedImage As Bitmap
        Get
            Return _arrowBitmap
        End Get
        Set(ByVal value As Bitmap)
            _arrowBitmap = value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>Widest a comment window grows before its text wraps.</summary>
    Public WriteOnly Property CommentWindowWidth As Short
        Set(ByVal value As Short)
            ' Only the width is stored; unlike most setters here, no layout rebuild follows.
            _maxTooltipWidth = value
        End Set
    End Property

    ' Barcode and QR-code cells: the text under the bars, bars stretched to the cell, the QR module
    ' size in pixels and the QR error correction level.
    Public Property DisplayBarcodeText As Boolean = True
    Public Property StretchBarcode As Boolean
    Public Property QRCodeModuleSize As Integer = 3
    Public Property CorrectionLevel As CorrectionLevelEnum

    ' Settings kept for the callers that set them; no engine code reads them yet.
    Public Property AutoScale As Boolean
    Public Property ReadonlyFocusRect As FocusRectEnum
    Public Property ScrollBarStyle As ScrollBarStyleEnum
    Public Property HighLightMode As HighLightModeEnum
    Public Property DisplayClientBorder As Boolean
    Public Property LockButton As Boolean
    Public Property AdditionalSettings As Integer
    Public Property LineSpacing As Integer
    Public Property CellPadding As Integer
    Public Property CellBorderColorFixed As Color

    Public Property TabKeyMoveTo As TabKeyMoveToEnum
    ''' <summary>
    ''' NullText starts as "(Null)" and MouseWheelSpeed starts at one row per notch; both are plain
    ''' auto-properties.
    ''' </summary>
    Public Property NullText As String = "(Null)"
    ''' <summary>The rows a notch of the mouse wheel scrolls.</summary>
    Public Property MouseWheelSpeed As Short = 1

#End Region

#Region "Colours"

    Public Property GridColor As Color
        Get
            Return _appearance.GridColor
        End Get
        Set(ByVal value As Color)
            ' Every colour setter in this region writes one field of _appearance and rebuilds the
            ' layout so the new colour shows. The write-only ones have no getter to read the
            ' colour back.
            _appearance.GridColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property CellBorderColor As Color
        Set(ByVal value As Color)
            _appearance.CellBorderColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property BorderColor As Color
        Set(ByVal value As Color)
            _appearance.BorderColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property SelectionBorderColor As Color
        Set(ByVal value As Color)
            _appearance.SelectionBorderColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property BackColorBkg As Color
        Set(ByVal value As Color)
            _appearance.BackColorBkg = value
            RefreshLayout()
        End Set
    End Property

    Public Property BackColorFixed As Color
        Get
            Return _appearance.FixedBackColor
        End Get
        Set(ByVal value As Color)
            _appearance.FixedBackColor = value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>Fill of the fixed cells in the selected rows and columns.</summary>
    Public WriteOnly Property BackColorFixedSel As Color
        Set(ByVal value As Color)
            _appearance.FixedSelectionBackColor = value
            RefreshLayout()
        End Set
    End Property

    Public Property BackColorSel As Color
        Get
            Return _appearance.SelectionBackColor
        End Get
        Set(ByVal value As Color)
            _appearance.SelectionBackColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property BackColorActiveCellSel As Color
        Set(ByVal value As Color)
            _appearance.ActiveCellBackColor = value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>Back colours of the odd (1) and even (2) rows.</summary>
    Public Property BackColor1 As Color
        Get
            Return _appearance.OddRowBackColor
        End Get
        Set(ByVal value As Color)
            _appearance.OddRowBackColor = value
            RefreshLayout()
        End Set
    End Property

    Public Property BackColor2 As Color
        Get
            Return _appearance.EvenRowBackColor
        End Get
        Set(ByVal value As Color)
            _appearance.EvenRowBackColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property BackColorScrollBar As Color
        Set(ByVal value As Color)
            _appearance.ScrollBarColor = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property SortIndicatorColor As Color
        Set(ByVal value As Color)
            _appearance.ArrowColor = value
            RefreshLayout()
        End Set
    End Property

#End Region

#Region "Behaviour"

    ''' <summary>A locked grid opens no editor and takes no typing.</summary>
    Public WriteOnly Property Locked As Boolean
        Set(ByVal value As Boolean)
            ' Both the public IsLocked flag and the layout's read-only flag are set, so both sides
            ' see the lock. No layout rebuild follows.
            IsLocked = value
            _layout.IsReadOnly = value
        End Set
    End Property

    Public WriteOnly Property MultiSelect As Boolean
        Set(ByVal value As Boolean)
            ' Multi-select is only a stored flag and triggers no rebuild.
            _isMultiSelect = value
        End Set
    End Property

    Public WriteOnly Property SelectionMode As SelectionModeEnum
        Set(ByVal value As SelectionModeEnum)
            _layout.SelectionMode = value
            RefreshLayout()
        End Set
    End Property

    Public WriteOnly Property AllowUserPaste As ClipboardDataEnum
        Set(ByVal value As ClipboardDataEnum)
            ' The paste permission is kept in _editMode; no rebuild follows.
            _editMode = value
        End Set
    End Property

    Public WriteOnly Property AllowUserResizing As ResizeEnum
        Set(ByVal value As ResizeEnum)
            ' The resize mode is stored as a byte in the layout and is not redrawn, since it only
            ' changes what dragging allows.
            _layout.ColumnResizeMode = CByte(value)
        End Set
    End Property

    Public Property AllowUserSort As Boolean
        Get
            Return _layout.AllowUserSort
        End Get
        Set(ByVal value As Boolean)
            _layout.AllowUserSort = value
        End Set
    End Property

    Public WriteOnly Property AllowFilter As Boolean
        Set(ByVal value As Boolean)
            _layout.AutoFilter = value
        End Set
    End Property

    ''' <summary>The last row adds an item to the bound list; only as far as the list allows it.</summary>
    Public Property AllowNew As Boolean
        Get
            Return CanAddRows
        End Get
        Set(ByVal value As Boolean)
            ' UpdateBindingFlags first recomputes CanAddRows from the bound list, and the value is
            ' then ANDed into it, so True cannot turn on adding when the list forbids it. Reading
            ' AllowNew back can therefore give False after setting True.
            UpdateBindingFlags()
            CanAddRows = CanAddRows AndAlso value
            ' With a data source the row count is rebuilt as list items plus fixed rows, plus one
            ' row for adding. For example, 5 items, 1 fixed row and adding allowed give 7 rows.
            ' Without a data source only the flag changes.
            If Not HasNoDataSource Then ResizeRows(_currencyManager.Count + _layout.MinColumn + If(CanAddRows, 1, 0))
        End Set
    End Property

    ''' <summary>The caret position in the editor that is open.</summary>
    Public Property SelectionStart As Short
        Get
            ' The getter answers from the first visible editor, checking the row model, then the
            ' calendar editor, and otherwise the text editor. The position is narrowed to Short.
            If GetRowModel().Visible Then Return CShort(GetRowModel().GetSelectionStart())
            If GetCalendarEditor().Visible Then Return CShort(GetCalendarEditor().GetEditorSelectionStart())
            Return CShort(GetTextEditor().GetSelectionStart())
        End Get
        Set(ByVal value As Short)
            ' The setter does not stop at the first match; it sets the caret in every editor that
            ' is visible.
            If GetRowModel().Visible Then GetRowModel().SetSelectionStart(value)
            If GetCalendarEditor().Visible Then GetCalendarEditor().SetEditorSelectionStart(value)
            If GetTextEditor().Visible Then GetTextEditor().SetSelectionStart(value)
        End Set
    End Property

    Public ReadOnly Property EditorVisible As Boolean
        Get
            Return VisibleEditor() IsNot Nothing
        End Get
    End Property

    ''' <summary>The cell editor on show, or Nothing.</summary>
    Private Function VisibleEditor() As Control
        For Each editor As Control In Controls
            ' Controls is searched in order and the first visible control that IsCellEditor
            ' accepts is returned. EditorVisible only tests that result against Nothing.
            If editor.Visible AndAlso IsCellEditor(editor) Then Return editor
        Next
        Return Nothing
    End Function

#End Region

#Region "Objects"

    Public Function Cell(ByVal row As Integer, ByVal col As Integer) As Cell
        ' Each call builds a new Cell that holds the grid and the coordinates, so two calls for
        ' the same cell give two objects over the same data.
        Return New Cell(Me, row, col)
    End Function

    ''' <summary>The column is the one whose row-0 text is colName.</summary>
    Public Function Cell(ByVal row As Integer, ByVal colName As String) As Cell
        ' A name that no row-0 cell holds makes ColumnIndex return -1, which is passed to Cell
        ' unchanged. The same holds for Column(name).
        Return New Cell(Me, row, ColumnIndex(colName))
    End Function

    Public Function Column(ByVal index As Integer) As Column
        Return New Column(Me, index)
    End Function

    Public Function Column(ByVal name As String) As Column
        Return New Column(Me, ColumnIndex(name))
    End Function

    Public Function Row(ByVal index As Integer) As Row
        Return New Row(Me, index)
    End Function

    Public Function Range(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Range
        Return New Range(Me, row1, col1, row2, col2)
    End Function

    Public ReadOnly Property Selection As Range
        Get
            ' With the swapped names, SelectionRange.MinCol and EndColumn are rows and MinRow and
            ' EndRow are columns. They fill the row1, col1, row2, col2 order that Range expects.
            Return New Range(Me, _layout.SelectionRange.MinCol, _layout.SelectionRange.MinRow, _layout.SelectionRange.EndColumn, _layout.SelectionRange.EndRow)
        End Get
    End Property

    Public ReadOnly Property ActiveCell As Cell
        Get
            ' The active cell is the first corner of ActiveRange, read in the same swapped order:
            ' MinCol as the row and MinRow as the column.
            Return New Cell(Me, _layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
        End Get
    End Property

    ''' <summary>Column 0 gives the drop-down list shared by combo cells; any other column its own list.</summary>
    Public Function ComboBox(ByVal col As Integer) As ComboBox
        If col = 0 Then Return New ComboBox(GetColumnModel())
        ' Any column but 0 first has its combo editor created if needed, then is looked up, so the
        ' wrapper always gets that column's own list.
        EnsureComboEditor(col)
        Return New ComboBox(FindComboEditor(col))
    End Function

    Public ReadOnly Property Images As Images
        Get
            Return _imageList
        End Get
    End Property

    Public ReadOnly Property PageSetup As PageSetup
        Get
            Return printSettings
        End Get
    End Property

    ''' <summary>The engine reads these as reportTitles.</summary>
    Public ReadOnly Property ReportTitles As New ReportTitles

    Public ReadOnly Property HPageBreaks As HPageBreaks
        Get
            Return _hPageBreaks
        End Get
    End Property

    Public ReadOnly Property VPageBreaks As VPageBreaks
        Get
            Return _vPageBreaks
        End Get
    End Property

    Public ReadOnly Property Tree As Tree
        Get
            ' The Tree wrapper is made on first read and kept in _tree, so the tree overload of
            ' AddItem and every later read share one Tree.
            If _tree Is Nothing Then _tree = New Tree(Me)
            Return _tree
        End Get
    End Property

    ''' <summary>The chart anchored at the cell, or Nothing.</summary>
    Public Function Chart(ByVal row As Integer, ByVal col As Integer) As Chart
        For Each item As Chart In _charts
            ' The chart list is searched linearly and the first chart anchored at the cell wins.
            If item.Row = row AndAlso item.Col = col Then Return item
        Next
        Return Nothing
    End Function

    Public Sub AddChart(ByVal row As Integer, ByVal col As Integer)
        ' A chart is added only when none is anchored at the cell yet. The cell's value is set in
        ' either case, so calling AddChart twice leaves one chart.
        If Chart(row, col) Is Nothing Then _charts.Add(New Chart With {.Row = row, .Col = col})
        SetCellValue(row, col, True, "")
    End Sub

    ''' <summary>The cell under the client point, or Nothing off the grid.</summary>
    Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As Cell
        Dim hitRow, hitCol As Integer
        ' Points outside the grid's total drawn size return Nothing before any lookup. The bounds
        ' are inclusive, so x equal to TotalWidth still goes on to PointToCell.
        If x < 0 OrElse x > TotalWidth OrElse y < 0 OrElse y > TotalHeight Then Return Nothing
        PointToCell(x, y, hitRow, hitCol)
        ' PointToCell can yield an index that is negative or past the last row or column; those
        ' also give Nothing. MaxColumn bounds the row and MaxRow the column.
        If hitRow < 0 OrElse hitCol < 0 OrElse hitRow > _layout.MaxColumn OrElse hitCol > _layout.MaxRow Then Return Nothing
        Return New Cell(Me, hitRow, hitCol)
    End Function

    Public ReadOnly Property MouseRow As Integer
        Get
            ' MousePosition is in screen coordinates and is turned into client coordinates for
            ' HitTest. Off the grid, MouseRow and MouseCol report -1.
            Dim mouse As Cell = HitTest(PointToClient(MousePosition).X, PointToClient(MousePosition).Y)
            Return If(mouse Is Nothing, -1, mouse.Row)
        End Get
    End Property

    Public ReadOnly Property MouseCol As Integer
        Get
            Dim mouse As Cell = HitTest(PointToClient(MousePosition).X, PointToClient(MousePosition).Y)
            Return If(mouse Is Nothing, -1, mouse.Col)
        End Get
    End Property

#End Region

#Region "Rows"

    ''' <summary>Appends a row; the tab-separated fields fill the columns from the first non-fixed one.</summary>
    Public Sub AddItem(ByVal text As String, ByVal redraw As Boolean)
        ' After ResizeRows, MaxColumn is the new last row, and MinRow is the fixed-column count,
        ' that is, the first non-fixed column. For example, "a" & vbTab & "b" with one fixed
        ' column puts a in column 1 and b in column 2.
        ResizeRows(Rows + 1)
        PutTexts(_layout.MaxColumn, _layout.MinRow, text)
        If redraw Then RefreshLayout()
    End Sub

    ''' <summary>Appends a tree node under the last node of a lower level.</summary>
    Public Sub AddItem(ByVal level As Integer, ByVal text As String, ByVal imageKey As String)
        Tree.AddItem(level, text, imageKey)
    End Sub

    Public Sub RemoveItem(ByVal index As Integer)
        ' One row is removed by deleting the range from index to index.
        DeleteRows(index, index, False)
    End Sub

    Public Overrides Sub Refresh()
        ' The layout is rebuilt before the base Refresh repaints, so the repaint draws the current
        ' layout.
        RefreshLayout()
        MyBase.Refresh()
    End Sub

    ''' <summary>Clears every column's sort indicator (a disabled one stays) and the bound list's sort.</summary>
    Public Sub RemoveSort()
        ' Column 0 is skipped. For each other column, if both of the top two alignment bits (192)
        ' are set, the byte stays as is. Otherwise both bits are cleared with the mask 63. For
        ' example, 133 has only bit 7 of the pair set, so it becomes 5.
        For i As Integer = 1 To _layout.MaxRow
            If (_columnInfos(i).Alignment And 192) <> 192 Then _columnInfos(i).Alignment = CByte(_columnInfos(i).Alignment And 63)
        Next
        ' The bound list's sort is removed only when the list is an IBindingList that reports
        ' SupportsSorting; other lists keep their order.
        If Not HasNoDataSource AndAlso TypeOf _currencyManager.List Is ComponentModel.IBindingList Then
            If CType(_currencyManager.List, ComponentModel.IBindingList).SupportsSorting Then CType(_currencyManager.List, ComponentModel.IBindingList).RemoveSort()
        End If
        RefreshLayout()
    End Sub

#End Region

#Region "Data binding"

    Public Property DataSource As Object
        Get
            Return _dataSource
        End Get
        Set(ByVal value As Object)
            _dataSource = value
            ' Every assignment rebinds, even when the same object is assigned again.
            RebindGrid()
        End Set
    End Property

    Public ReadOnly Property ListManager As CurrencyManager
        Get
            Return _currencyManager
        End Get
    End Property

    ''' <summary>Commits the open editor and the bound list's pending edit; a failure is reported through DataError.</summary>
    Public Sub EndCurrentEdit()
        ' The open editor is closed first, so its value reaches the bound row before the list
        ' commits it.
        EndEditing()
        If HasNoDataSource Then Return
        Try
            _currencyManager.EndCurrentEdit()
        Catch ex As Exception
            ' On a failed commit the pending edit is cancelled, and DataError is raised with
            ' ThrowException False. A handler that sets it True makes the bare Throw rethrow the
            ' original exception with its stack.
            _currencyManager.CancelCurrentEdit()
            Dim args As New DataErrorEventArgs(ex, False)
            RaiseEvent DataError(Me, args)
            If args.ThrowException Then Throw
        End Try
    End Sub

#End Region

    ''' <summary>Shows the product, version and licence state.</summary>
    Public Sub AboutBox()
        MsgBox(AboutText(), MsgBoxStyle.Information, Rendering.GridHelpers.AboutPrefix & Rendering.GridHelpers.ProductTitle)
    End Sub

    Friend Function AboutText() As String
        Rendering.GridHelpers.InitializeResources()
        ' InitializeResources runs before any of the resource strings are read. The last line
        ' depends on ValidateLicense: the licensed text, or the unregistered prefix with the buy
        ' text and its address.
        Return Rendering.GridHelpers.ProductTitle & vbCrLf & Rendering.GridHelpers.VersionLabel & ProductVersion & vbCrLf & Rendering.GridHelpers.CopyrightNotice & vbCrLf & vbCrLf &
            If(ValidateLicense(), Rendering.GridHelpers.LicensedText, Rendering.GridHelpers.UnregisteredPrefix & Rendering.GridHelpers.BuyNowText & " " & Rendering.GridHelpers.BuyNowUrl)
    End Function

    ' The button of a button cell's editor.
    Private Sub RowModel_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles RowModel.ButtonClick
        ' The event carries only the row of _currentCell at the moment the button is clicked.
        RaiseEvent ButtonClick(Me, New ButtonClickEventArgs(_currentCell.Row))
    End Sub

#Region "Engine access for the public objects"

    ''' <summary>
    ''' ByRef lets an edit change the very variable that EditStyles or EditCells stores back after
    ''' the call.
    ''' </summary>
    Friend Delegate Sub StyleEdit(ByRef style As CellStyle2, ByVal row As Integer, ByVal col As Integer)
    Friend Delegate Sub CellEdit(ByRef cell As CellInfo)

    Friend ReadOnly Property ColumnInfos As ColumnInfo()
        Get
            ' The engine's own arrays are returned, not copies, so writes through ColumnInfos or
            ' RowInfos change the grid directly and show at the next layout rebuild.
            Return _columnInfos
        End Get
    End Property

    Friend ReadOnly Property RowInfos As RowInfo()
        Get
            Return _rowInfos
        End Get
    End Property

    ''' <summary>Index of the column whose row-0 text is name, or -1.</summary>
    Friend Function ColumnIndex(ByVal name As String) As Integer
        ' Row 0 is scanned from column 0 up to the last column, comparing each cell's Formula, and
        ' the first match wins. Because ReadCell resolves merges, a merged header answers for
        ' every column it covers.
        For col As Integer = 0 To _layout.MaxRow
            If ReadCell(0, col).Formula = name Then Return col
        Next
        Return -1
    End Function

    ''' <summary>A cell covered by a merge reads as the merge's first cell.</summary>
    Friend Function ReadCell(ByVal row As Integer, ByVal col As Integer) As CellInfo
        Dim cell As CellInfo
        ' A negative handle marks a cell covered by a merge. Only in-range cells are tested, and
        ' _cellHandles is indexed column first. A covered cell is redirected to the merge's first
        ' cell: MinCol gives its row and MinRow its column.
        If row >= 0 AndAlso col >= 0 AndAlso row <= _layout.MaxColumn AndAlso col <= _layout.MaxRow AndAlso _cellHandles(col, row).ToInt64() < 0 Then
            Dim merge As Integer = FindMergeIndex(row, col)
            If merge >= 0 Then
                row = _mergedRanges(merge).MinCol
                col = _mergedRanges(merge).MinRow
            End If
        End If
        LoadCellData(row, col, cell, False, True)
        Return cell
    End Function

    Friend Function ReadStyle(ByVal row As Integer, ByVal col As Integer) As CellStyle2
        Return _styleTable(ReadCell(row, col).StyleIndex)
    End Function

    Friend Function ReadBackColor(ByVal row As Integer, ByVal col As Integer) As Color
        Return GetCellBackColor(ReadCell(row, col))
    End Function

    Friend Function ReadFont(ByVal row As Integer, ByVal col As Integer) As Font
        Dim cell As CellInfo = ReadCell(row, col)
        ' The font is looked up at the cell ReadCell settled on, so a covered cell gets the font
        ' of its merge's first cell.
        Return GetCellFont(cell.Row, cell.Column)
    End Function

    Friend Function ColumnFormat(ByVal col As Integer) As String
        Return GetFormatString(_columnInfos(col).FormatIndex)
    End Function

    Friend Sub WriteText(ByVal row As Integer, ByVal col As Integer, ByVal text As String)
        Dim cell As CellInfo = ReadCell(row, col)
        ' Writing through ReadCell means text aimed at a covered cell lands in the merge's first
        ' cell. WriteImage and RepaintCell resolve the cell the same way.
        ChangeCellText(cell.Row, cell.Column, text)
    End Sub

    Friend Sub WriteImage(ByVal row As Integer, ByVal col As Integer, ByVal key As String)
        Dim cell As CellInfo = ReadCell(row, col)
        SetCellImage(cell.Row, cell.Column, key)
    End Sub

    Friend Sub RepaintCell(ByVal row As Integer, ByVal col As Integer)
        RefreshCell(ReadCell(row, col))
    End Sub

    ''' <summary>Stores the fields of row from col on without raising the text events.</summary>
    Friend Sub PutTexts(ByVal row As Integer, ByVal col As Integer, ByVal text As String)
        ' Split gives UBound + 1 fields, and the end column is clipped to the last column. For
        ' example, col 1, three fields and MaxRow 2 give columns 1 to 2, and the third field is
        ' not stored. Each cell takes the field at its column minus col.
        Dim fields() As String = Split(text, vbTab)
        EditCells(row, col, row, Math.Min(col + UBound(fields), _layout.MaxRow), Sub(ByRef cell As CellInfo) cell.Formula = fields(cell.Column - col))
    End Sub

    ''' <summary>Gives each cell of the range (a merge's covered cells aside) a style edited from its own.</summary>
    Friend Sub EditStyles(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal edit As StyleEdit)
        Dim cell As CellInfo
        For r As Integer = row1 To row2
            For c As Integer = col1 To col2
                ' A cell is edited only when it loads and its handle is not negative, so covered
                ' cells keep their own style. The edited style is turned back into a style index,
                ' and the cell keeps its font index.
                If LoadCellData(r, c, cell, True, True) AndAlso _cellHandles(c, r).ToInt64() >= 0 Then
                    Dim style As CellStyle2 = _styleTable(cell.StyleIndex)
                    edit(style, r, c)
                    SetCellStyleAndFont(r, c, GetStyleIndex(style), cell.FontIndex)
                End If
            Next
        Next
        RefreshLayout()
    End Sub

    Friend Sub EditCells(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal edit As CellEdit)
        Dim cell As CellInfo
        For r As Integer = row1 To row2
            For c As Integer = col1 To col2
                ' The same skip rule as EditStyles applies. The edited CellInfo is written back
                ' through StoreCell, and one layout rebuild follows the whole range.
                If LoadCellData(r, c, cell, False, True) AndAlso _cellHandles(c, r).ToInt64() >= 0 Then
                    edit(cell)
                    StoreCell(cell, False)
                End If
            Next
        Next
        RefreshLayout()
    End Sub

    Friend Sub EditFonts(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal edit As Func(Of Font, Font))
        For r As Integer = row1 To row2
            For c As Integer = col1 To col2
                ' This loop checks the row and column bounds itself. The edit function receives
                ' each cell's current font and returns the font to set.
                If r <= _layout.MaxColumn AndAlso c <= _layout.MaxRow AndAlso _cellHandles(c, r).ToInt64() >= 0 Then SetCellFont(r, c, edit(GetCellFont(r, c)))
            Next
        Next
        RefreshLayout()
    End Sub

    Friend Sub MergeRange(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal merge As Boolean)
        MergeCells(row1, col1, row2, col2, merge, False, True)
    End Sub

    Friend Sub PasteRange(ByVal row As Integer, ByVal col As Integer)
        PasteFromClipboard(row, col, True)
    End Sub

    Friend Sub ClearRange(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        For r As Integer = row1 To row2
            For c As Integer = col1 To col2
                ' Each cell is reset one at a time, and the layout is rebuilt once after the whole
                ' range.
                ResetRange(r, c)
            Next
        Next
        RefreshLayout()
    End Sub

    Friend Sub DeleteCols(ByVal col1 As Integer, ByVal col2 As Integer)
        DeleteColumnsCore(col1, col2)
    End Sub

    Friend Sub SetColumnCellType(ByVal col As Integer, ByVal value As CellTypeEnum)
        _columnInfos(col).Kind2 = CByte(value)
        ' The cell type is kept as a byte in the column's Kind2. A combo column gets its own
        ' drop-down editor at once, so ComboBox(col) can find it.
        If value = CellTypeEnum.ComboBox Then EnsureComboEditor(col)
        RefreshLayout()
    End Sub

    ''' <summary>Inserts count empty rows at row; the rows, merges and charts below move down.</summary>
    Friend Sub InsertRows(ByVal row As Integer, ByVal count As Integer)
        ' The open editor is stored and closed first, as DeleteRows does, before rows move under it.
        EndEditing()
        ' The grid grows first so the arrays have room. The loop then walks from the new last row
        ' upward, so each source row is read before it is overwritten. For example, inserting 1
        ' row at 2 into rows 0 to 4 gives row 5 from 4, 4 from 3 and 3 from 2, and leaves row 2
        ' blank.
        ResizeRows(Rows + count)
        For r As Integer = _layout.MaxColumn To row Step -1
            ' A new row gets height -1 and visible; its cells get a zero handle, that is, no
            ' stored cell.
            _rowInfos(r) = If(r >= row + count, _rowInfos(r - count), New RowInfo With {.RowHeight = -1, .Visible = True})
            For c As Integer = 0 To _layout.MaxRow
                _cellHandles(c, r) = If(r >= row + count, _cellHandles(c, r - count), IntPtr.Zero)
            Next
        Next
        For i As Integer = 0 To UBound(_mergedRanges)
            ' Merges whose first row is at or below the insert point move down by count. Only
            ' entries with EndColumn above 0 are shifted.
            If _mergedRanges(i).MinCol >= row AndAlso _mergedRanges(i).EndColumn > 0 Then
                _mergedRanges(i).MinCol += count
                _mergedRanges(i).EndColumn += count
            End If
        Next
        For Each item As Chart In _charts
            ' Charts anchored at or below the insert row move down with their cells.
            If item.Row >= row Then item.Row += count
        Next
        RefreshLayout()
    End Sub

    ''' <summary>Inserts count empty columns at col; the columns, merges and charts to the right move over.</summary>
    Friend Sub InsertCols(ByVal col As Integer, ByVal count As Integer)
        EndEditing()
        SetColumnCount(Cols + count)
        For c As Integer = _layout.MaxRow To col Step -1
            ' The column loop mirrors InsertRows, walking right to left. A new column takes
            ' _defaultColumnWidth and is visible and bindable.
            _columnInfos(c) = If(c >= col + count, _columnInfos(c - count), New ColumnInfo With {.CellWidth = CInt(_defaultColumnWidth), .Visible = True, .IsBindable = True})
            For r As Integer = 0 To _layout.MaxColumn
                _cellHandles(c, r) = If(c >= col + count, _cellHandles(c - count, r), IntPtr.Zero)
            Next
        Next
        For i As Integer = 0 To UBound(_mergedRanges)
            ' Merges whose first column is at or right of col move over by count, again only when
            ' EndRow is above 0.
            If _mergedRanges(i).MinRow >= col AndAlso _mergedRanges(i).EndRow > 0 Then
                _mergedRanges(i).MinRow += count
                _mergedRanges(i).EndRow += count
            End If
        Next
        For Each item As Chart In _charts
            If item.Col >= col Then item.Col += count
        Next
        RefreshLayout()
    End Sub

    Friend Shared Function SetBits(ByVal value As Byte, ByVal shift As Integer, ByVal bits As Integer) As Byte
        ' The two bits at shift are cleared, and the low two bits of bits are put there. For
        ' example, value 15, shift 2 and bits 1 give (15 And Not 12) = 3, then 3 Or 4 = 7.
        Return CByte((value And Not (3 << shift)) Or ((bits And 3) << shift))
    End Function

    ''' <summary>AlignmentEnum is horizontal*4+vertical; the engine keeps horizontal in bits 0-1 and vertical in bits 2-3.</summary>
    Friend Shared Function SwapAlignment(ByVal value As Integer) As Byte
        ' For example, 6 is horizontal 1 and vertical 2. (6 And 3) * 4 = 8 puts the vertical 2 in
        ' bits 2-3, and (6 \ 4) And 3 = 1 puts the horizontal 1 in bits 0-1, giving 9.
        Return CByte((value And 3) * 4 + ((value \ 4) And 3))
    End Function

#End Region

End Class
End Namespace
