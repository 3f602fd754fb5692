' Persists grid cell data in two forms: length-prefixed fonts, strings and colors written to and
' read from a VB file number, and per-cell memory blocks in _cellHeap addressed through
' _cellHandles. StoreCell packs a cell into a 12-byte header followed by UTF-16 text, comment and
' tag bytes, or sends edited text to a bound data source. SetCellStyleAndFont and ChangeCellText
' update one cell at a time, and both go through StoreCell when the block content changes. The
' current cell's buffer is kept in step with every stored block. AddCellPicture converts a
' centered, fitted bitmap placement into cell anchors and fractional offsets for a workbook
' writer.
Option Strict On
Option Explicit On

Imports ExcelExport
Imports SelraVex.Controls
Imports SelraVex.Messages
Imports NativeInterop

Namespace SelraVex
Partial Public Class Grid
  Inherits UserControl

  ''' <summary>
  ''' Only when set does StoreCell write a bound cell's text into the data source. Otherwise that
  ''' text is dropped.
  ''' </summary>
  Private CanEdit As Boolean
  ''' <summary>
  ''' ChangeCellText clears this once the active editor has been reloaded with the stored text.
  ''' </summary>
  Private _hasPendingEdit As Boolean
  ''' <summary>
  ''' Searched by key in AddCellPicture. Any lookup exception there makes the picture be skipped.
  ''' </summary>
  Private _imageList As Images

#Region "File Helpers"

  ' Reads a font from the file
  '
  Private Function ReadFont(ByVal fileNumber As Integer) As Font
    Dim Bold, Italic, Strikeout, Underline As Boolean
    Dim Style As FontStyle
    Dim FontNameLen As Short
    Dim FontSize As Single
    Dim FontName As String

    ' The read order must match WriteFont: size, the four style flags, a Short length, then the
    ' name's characters.
    FileGet(fileNumber, FontSize)
    FileGet(fileNumber, Bold)
    FileGet(fileNumber, Italic)
    FileGet(fileNumber, Underline)
    FileGet(fileNumber, Strikeout)
    FileGet(fileNumber, FontNameLen)
    ' The name buffer is sized with Space first, so the read takes exactly FontNameLen characters.
    FontName = Space(FontNameLen)
    FileGet(fileNumber, FontName, , False)

    ' Each stored flag ORs its FontStyle bit onto Regular. For example, Bold and Underline give
    ' Bold Or Underline.
    Style = FontStyle.Regular
    If Bold Then Style = Style Or FontStyle.Bold
    If Italic Then Style = Style Or FontStyle.Italic
    If Underline Then Style = Style Or FontStyle.Underline
    If Strikeout Then Style = Style Or FontStyle.Strikeout

    Return New Font(FontName, FontSize, Style)

  End Function

  'String written using 2 bytes for length info
  '
  Private Function ReadString(ByVal fileNumber As Integer) As String
    Dim Len As Short

    ' A zero length leaves Buf as the empty string from Space(0), and no characters are read.
    FileGet(fileNumber, Len)
    Dim Buf As String = Space(Len)
    If Len > 0 Then FileGet(fileNumber, Buf, , False)
    Return Buf

  End Function

  ' Write a color in the file
  '
  Private Sub WriteColor(ByVal fileNumber As Integer, ByVal value As Color)

    Dim record As ColorRecord
    Dim colorKind As Integer

    ' IsKnownColor tells the reader whether ColorValue holds a KnownColor value or a packed ARGB value.
    If value.IsKnownColor OrElse value.IsNamedColor OrElse value.IsSystemColor Then colorKind = 1 Else colorKind = 0
    ' colorKind only feeds this flag. A known, named or system color stores its KnownColor number.
    ' Any other color stores ToArgb.
    record.IsKnownColor = (colorKind <> 0)
    If record.IsKnownColor Then
      record.ColorValue = CInt(value.ToKnownColor)
    Else
      record.ColorValue = value.ToArgb
    End If
    ' The whole record goes out in one FilePut, so a reader must fetch a ColorRecord of the same
    ' layout.
    FilePut(fileNumber, record)

  End Sub

  ' Writes a font in the file
  '
  Private Sub WriteFont(ByVal fileNumber As Integer, ByVal font As Font)
    ' The field order here is the one ReadFont expects.
    FilePut(fileNumber, font.Size)
    FilePut(fileNumber, font.Bold)
    FilePut(fileNumber, font.Italic)
    FilePut(fileNumber, font.Underline)
    FilePut(fileNumber, font.Strikeout)
    ' The Short length prefix is what NativeMethods.lstrlenA returns for the name, followed by the
    ' characters without a fixed length.
    FilePut(fileNumber, CShort(NativeMethods.lstrlenA(font.Name)))
    FilePut(fileNumber, font.Name, , False)
  End Sub

  ' String written using 2 bytes for length info
  '
  Private Sub WriteString(ByVal fileNumber As Integer, ByVal text As String)

    ' Nothing is written as length 0 with no characters, so ReadString returns an empty string for
    ' both Nothing and "".
    If (text Is Nothing) Then
      FilePut(fileNumber, CShort(0))
    Else
      FilePut(fileNumber, CShort(NativeMethods.lstrlenA(text)))
      FilePut(fileNumber, text, , False)
    End If

  End Sub

#End Region

#Region "Private Definitions"

  ' Writes the data of a single cell into its memory block.
  '
  Private Sub StoreCell(ByRef cell As CellInfo, Optional ByVal raiseTextEvent As Boolean = True)

    Dim blank As Boolean
    Dim TagBytes() As Byte
    Dim Cancel As Boolean
    Dim CommentBytes(), TextBytes() As Byte
    Dim target As IntPtr
    Dim TextEncoder As System.Text.UnicodeEncoding
    ' Five Shorts in this order: style index, font index, then the byte lengths of the text,
    ' comment and tag.
    Dim header(4) As Short

    ' Unused parts stay as empty arrays, so the later copies only run for parts with a non-zero
    ' length.
    TextBytes = New Byte() {}
    CommentBytes = New Byte() {}
    TagBytes = New Byte() {}
    TextEncoder = New System.Text.UnicodeEncoding
    Cancel = False

    If (cell.Row < 0) Then Exit Sub
    If (cell.Column < 0) Then Exit Sub
    If (cell.Row > _layout.MaxColumn) Then Exit Sub
    If (cell.Column > _layout.MaxRow) Then Exit Sub
    ' A negative handle marks a cell that takes no storage. Zero means no block has been allocated
    ' yet.
    If (_cellHandles(cell.Column, cell.Row).ToInt64() < 0) Then Exit Sub

    ' Text is kept in the block only when there is no data source, the row lies before MinColumn
    ' or the column is 0. Other bound cells send their text to the data source, and header(2) stays 0.
    If HasNoDataSource OrElse (cell.Row < _layout.MinColumn) OrElse cell.Column = 0 Then
      If raiseTextEvent Then
        ' A handler can set Cancel. The text is then not stored, but style, font, comment and tag
        ' still are.
        Dim e As New SetCellTextEventArgs(cell.Row, cell.Column, cell.Formula, False)
        RaiseEvent SetCellText(Me, e)
        Cancel = e.Cancel
      End If

      If cell.Formula Is Nothing Then
        header(2) = 0
      ElseIf Cancel Then
        header(2) = 0
      Else
        ' An empty Formula encodes to no bytes, so UBound is -1 and the length becomes 0, the same
        ' as Nothing.
        TextBytes = TextEncoder.GetBytes(cell.Formula)
        ' Cutting to index 32765 keeps 32766 bytes, an even count of whole UTF-16 units that fits
        ' in a Short. For example, 20000 characters (40000 bytes) are stored as 16383 characters.
        If UBound(TextBytes) > 32765 Then
          ReDim Preserve TextBytes(32765)
        End If
        header(2) = CShort(1 + UBound(TextBytes))
      End If
    ElseIf CanEdit Then

      'Update the data source
      Try
        ' The list item is cell.Row - _layout.MinColumn, so with MinColumn 1 grid row 3 writes
        ' item 2. Any exception thrown while setting the value is caught and ignored, and the
        ' block is still written afterwards.
        Dim typ As Type = _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).PropertyType
        If typ Is GetType(Boolean) Then
          ' "TRUE" in any case, as in the "True" the grid shows for the field, or "1" counts as
          ' True. Any other text writes False.
          If UCase(cell.Formula) = "TRUE" OrElse cell.Formula = "1" Then
            ' For example, "true", "TRUE" and "1" store True, while "yes" and "0" store False.
            _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), True)
          Else
            _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), False)
          End If
        Else

          ' Empty text becomes DBNull when flag &H10 is set or the field is not a String. An empty
          ' String field without that flag gets the text itself.
          If (Len(cell.Formula) = 0) Then
            If ((cell.Flags And &H10) <> 0) Then blank = True
            If Not (typ Is GetType(String)) Then blank = True
          End If

          If blank Then
            _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), DBNull.Value)
          Else

            ' A failed TryParse writes nothing, so the field keeps its old value. For example,
            ' "12a" into an Integer field changes nothing.
            If typ Is GetType(Int16) Then
              Dim i As Int16
              If Int16.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Integer) Then
              Dim i As Integer
              If Integer.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Int64) Then
              Dim i As Int64
              If Int64.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Single) Then
              Dim i As Single
              If Single.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Double) Then
              Dim i As Double
              If Double.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Decimal) Then
              Dim i As Decimal
              If Decimal.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Byte) Then
              Dim i As Byte
              If Byte.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(System.DateTime) Then
              Dim i As System.DateTime
              If System.DateTime.TryParse(cell.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), i)
            Else
              ' Field types not listed above receive the raw text and depend on the property's own
              ' conversion.
              _currencyManager.GetItemProperties()(_columnInfos(cell.Column).FieldIndex).SetValue(_currencyManager.List(CInt(cell.Row - _layout.MinColumn)), cell.Formula)
            End If
          End If

        End If

      Catch ex As Exception
      End Try

    End If

    ' Style and font are stored whichever branch handled the text, including for bound cells.
    header(0) = cell.StyleIndex
    header(1) = cell.FontIndex

    If cell.Comment Is Nothing Then
      header(3) = 0
    Else
      ' Comments use the same UTF-16 encoding and the same 32766-byte limit as the text.
      CommentBytes = TextEncoder.GetBytes(cell.Comment)
      If UBound(CommentBytes) > 32765 Then
        ReDim Preserve CommentBytes(32765)
      End If
      header(3) = CShort(1 + UBound(CommentBytes))
    End If

    If cell.Tag Is Nothing Then
      header(4) = 0
    Else
      ' The tag follows the same rule.
      TagBytes = TextEncoder.GetBytes(cell.Tag)
      If UBound(TagBytes) > 32765 Then
        ReDim Preserve TagBytes(32765)
      End If
      header(4) = CShort(1 + UBound(TagBytes))
    End If

    ' A cell with no style, font, text, comment, tag, barcode type or chart, with flag &H80 clear and
    ' low nibble 6, needs no block. The block is freed and the method returns before DisplayText or
    ' HasValue are set.
    If (header(0) = 0 AndAlso header(1) = 0 AndAlso header(2) = 0 AndAlso header(3) = 0 AndAlso header(4) = 0 AndAlso cell.BarcodeType = 0 AndAlso (cell.Flags And &HA0) = 0 AndAlso (cell.Flags And &HF) = 6) Then
      If _cellHandles(cell.Column, cell.Row).ToInt64() > 0 Then
        _cellHandles(cell.Column, cell.Row) = MessageTable.FreeBlock(_cellHeap, _cellHandles(cell.Column, cell.Row))
        Exit Sub
      End If
    Else

      ' The old block is freed first, because the new size depends on the new lengths.
      If _cellHandles(cell.Column, cell.Row).ToInt64() > 0 Then MessageTable.FreeBlock(_cellHeap, _cellHandles(cell.Column, cell.Row))

      ' The sum is Integer arithmetic, so it cannot overflow. For example, 10 text bytes and a
      ' 4-byte comment give 12 + 10 + 4 + 0 = 26 bytes.
      _cellHandles(cell.Column, cell.Row) = MessageTable.AllocBlock(_cellHeap, 12 + header(2) + header(3) + header(4))

      ' If allocation gives no positive handle, no bytes are written, but DisplayText and HasValue
      ' are still set below.
      If _cellHandles(cell.Column, cell.Row).ToInt64() > 0 Then

        target = _cellHandles(cell.Column, cell.Row)
        ' The five Shorts (style, font, text, comment, tag) fill the first 10 bytes.
        ' BarcodeType and Flags follow as one byte each, so the fixed
        ' header is 12 bytes.
        RtlMoveMemory(target, header, 10)
        target = OffsetPointer(target, 10)
        RtlMoveMemory(target, cell.BarcodeType, 1)
        target = OffsetPointer(target, 1)
        RtlMoveMemory(target, cell.Flags, 1)
        target = OffsetPointer(target, 1)

        ' Parts follow the header in the order text, comment, tag. Readers use the header lengths
        ' to find each part's offset.
        If header(2) > 0 Then
          RtlMoveMemory(target, TextBytes, header(2))
          target = OffsetPointer(target, header(2))
        End If

        If header(3) > 0 Then
          RtlMoveMemory(target, CommentBytes, header(3))
          target = OffsetPointer(target, header(3))
        End If

        If header(4) > 0 Then RtlMoveMemory(target, TagBytes, header(4))

      End If

      ' DisplayText is rebuilt from the flags and the formula whenever a block is kept.
      cell.DisplayText = FormatCellText(cell.Row, cell.Column, cell.Flags, cell.Formula)

      ' This copies the stored values into _currentCell, so the current cell buffer does not keep
      ' older values than the block.
      If cell.Row = _currentCell.Row AndAlso cell.Column = _currentCell.Column Then

        'Make sure the current cell buffer has all the data.
        '
        _currentCell.Comment = cell.Comment
        _currentCell.Formula = cell.Formula
        _currentCell.DisplayText = cell.DisplayText
        _currentCell.Tag = cell.Tag
        _currentCell.Flags = cell.Flags
        _currentCell.BarcodeType = cell.BarcodeType
        _currentCell.FontIndex = cell.FontIndex
        _currentCell.StyleIndex = cell.StyleIndex

      End If

      ' HasValue is only set on this path. The empty-cell path returns before reaching it.
      cell.HasValue = True

    End If

  End Sub

  ' Changes the stored style and font indexes of a single cell.
  '
  Private Sub SetCellStyleAndFont(ByVal row As Integer, ByVal col As Integer, ByVal styleIndex As Short, ByVal fontIndex As Short)

    Dim target As IntPtr

    If (row < 0) Then Exit Sub
    If (col < 0) Then Exit Sub
    If (row > _layout.MaxColumn) Then Exit Sub
    If (col > _layout.MaxRow) Then Exit Sub
    If (_cellHandles(col, row).ToInt64() < 0) Then Exit Sub

    ' With no block, one is only created when an index is positive. Clearing a cell that has no
    ' block does nothing.
    If _cellHandles(col, row) = IntPtr.Zero Then

      If (styleIndex > 0) OrElse (fontIndex > 0) Then

        ' 12 bytes is just the fixed header, because a new block has no text, comment or tag.
        _cellHandles(col, row) = MessageTable.AllocBlock(_cellHeap, 12)

        target = _cellHandles(col, row)
        If target.ToInt64() > 0 Then

          ' Six Shorts make 12 bytes. Entries 2 to 4 stay 0, so all three part lengths are zero.
          Dim header(5) As Short

          header(0) = styleIndex
          header(1) = fontIndex
          ' 1536 is &H0600. Read little-endian as the last two header bytes, it gives BarcodeType 0
          ' and Flags 6, the same default state that StoreCell treats as empty.
          header(5) = 1536S

          ' The current cell's Flags are set to the same default the block gets.
          If row = _currentCell.Row AndAlso col = _currentCell.Column Then _currentCell.Flags = 6

          RtlMoveMemory(target, header, 12)

        End If

      End If

    ElseIf styleIndex = 0 AndAlso fontIndex = 0 Then

      ' Clearing both goes through StoreCell so that an otherwise empty block is freed.
      ' raiseTextEvent is False, so no SetCellText event fires.
      Dim cell As New CellInfo
      ' The existing content is reloaded first, so text, comment and tag survive when StoreCell
      ' rewrites the block.
      LoadCellData(row, col, cell, False, True)
      cell.StyleIndex = 0S
      cell.FontIndex = 0S

      StoreCell(cell, False)

    Else

      ' A block already exists here, and at least one of the indexes is non-zero.
      target = _cellHandles(col, row)

      ' An existing block is updated in place, because style and font are the first two Shorts
      ' of the header.
      RtlMoveMemory(target, styleIndex, 2)
      target = OffsetPointer(target, 2)
      RtlMoveMemory(target, fontIndex, 2)

    End If

    ' This runs even when no block was allocated, so the current cell is marked stored with the
    ' new indexes.
    If row = _currentCell.Row AndAlso col = _currentCell.Column Then

      _currentCell.StyleIndex = styleIndex
      _currentCell.FontIndex = fontIndex
      _currentCell.HasValue = True

    End If

  End Sub

  'Writes the text of a single cell and refreshes the cell and its editor.
  '
  Private Sub ChangeCellText(ByVal row As Integer, ByVal col As Integer, ByVal text As String)

    Dim cell As New CellInfo

    ' _cellHandles is indexed (column, row).
    If _cellHandles(col, row).ToInt64() < 0 Then Exit Sub

    LoadCellData(row, col, cell, False, True)

    ' Cells with flag &H20 or &H40 set refuse text changes, again with no events.
    If (cell.Flags And &H20) <> 0 Then Exit Sub
    If (cell.Flags And &H40) <> 0 Then Exit Sub

    ' Unchanged text returns before storing, refreshing or raising events.
    If cell.Formula = text Then Exit Sub
    cell.Formula = text
    StoreCell(cell, True)

    ' Cells outside the area bounded by MinColumn and MinRow redraw the whole grid. Other cells
    ' refresh alone.
    If row < _layout.MinColumn OrElse col < _layout.MinRow Then
      Redraw()
    Else
      ' A bound cell is reloaded, because its text now comes back from the data source.
      If Not HasNoDataSource Then LoadCellData(cell.Row, cell.Column, cell, False, True)
      RefreshCell(cell)
    End If

    If _currentCell.Row = row AndAlso _currentCell.Column = col Then

      ' The current cell is reloaded so the editor code below sees the stored flags.
      LoadCellData(row, col, _currentCell, False, True)

      ' Kind 6 in the cell's low nibble means the cell uses its column's Kind2. For example, flags
      ' &H16 with Kind2 3 select the calendar editor.
      Dim kind As Byte = CByte(_currentCell.Flags And &HF)
      If kind = 6 Then kind = _columnInfos(_currentCell.Column).Kind2

      Select Case kind

        Case 0, 5, 6, 9, 10
          GetTextEditor().Text = text : GetTextEditor().SetSelectionStart(Len(text))

        Case 1
          ' Only cells that take their kind from the column use the column's combo editor. A cell
          ' with its own kind 1 uses GetColumnModel.
          If (_currentCell.Flags And &HF) = 6 Then
            Dim combo As ComboEditor = FindComboEditor(col)
            If combo IsNot Nothing Then combo.Text = text : combo.SetSelectionStart(Len(text))
          Else
            GetColumnModel().Text = text : GetColumnModel().SetSelectionStart(Len(text))
          End If

        Case 3, 7, 8
          ' The caret goes to the end of the editor's own text, which can differ in length from
          ' the text given.
          GetCalendarEditor().Text = text : GetCalendarEditor().SetEditorSelectionStart(Len(GetCalendarEditor().GetEditorText()))

        Case 4
          GetRowModel().Text = text
          GetRowModel().SetSelectionStart(Len(text))

      End Select

      ' The editor now holds the stored text, so no edit is pending.
      _hasPendingEdit = False

    End If

    ' Both events fire for every stored change, current cell or not, with CellChanging first.
    RaiseEvent CellChanging(Me, New CellChangingEventArgs(row, col))
    RaiseEvent CellChange(Me, New CellChangeEventArgs(row, col))

  End Sub

  ''' <summary>
  ''' Drawing is passed to GridHelpers. The default 16777215 is &amp;HFFFFFF and is passed on
  ''' unchanged.
  ''' </summary>
  Private Sub FillCellRect(ByVal hdc As Integer, ByVal rc As NativeMethods.Rect, Optional ByVal fillColor As Integer = 16777215)

    Rendering.GridHelpers.FillRectangleArea(hdc, rc, fillColor)

  End Sub

  ' Places the picture of a cell range in the exported workbook,
  ' scaled to fit the range when requested.
  '
  Private Sub AddCellPicture(ByVal writer As BiffWorkbookWriter, ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer, ByVal rowShift As Integer, ByVal colShift As Integer, ByVal placement As Byte, ByVal key As String)

    Dim startCol, endCol, totalHeight, totalWidth As Integer
    Dim scaleFactor As Double
    Dim leftOffset, rightOffset, topOffset, bottomOffset, i, picHeight, picWidth As Integer
    Dim bmp As Bitmap
    Dim offsetPos, startRow, endRow, cellSize As Integer

    Try
      Dim img As ImageItem = _imageList.Item(key)
      ' Only images whose GetFormat is 5 or 6 are placed. A missing key or any exception ends the
      ' method silently.
      If img.GetFormat() <> 5 AndAlso img.GetFormat() <> 6 Then Exit Sub
      bmp = img.Picture
      img = Nothing
    Catch ex As Exception
      Exit Sub
    End Try

    If bmp Is Nothing Then Exit Sub

    ' When both placement fields (bits 0-1 and bits 2-3) are zero, the picture is stretched over
    ' the whole range, ending one row and one column past it with zero offsets.
    If (placement And 3) = 0 AndAlso (placement And 12) / 4 = 0 Then
      writer.AddPicture(firstRow + rowShift, firstCol + colShift, lastRow + 1 + rowShift, lastCol + 1 + colShift, 0, 0, 0, 0, key)
      Exit Sub
    End If

    picWidth = bmp.Width
    picHeight = bmp.Height
    If picWidth = 0 Then Exit Sub
    If picHeight = 0 Then Exit Sub

    ' The range size is the sum of its column widths and row heights. A zero total in either
    ' direction skips the picture.
    totalWidth = 0
    For i = firstCol To lastCol
      totalWidth += GetColumnWidth(i)
    Next
    If totalWidth = 0 Then Exit Sub

    totalHeight = 0
    For i = firstRow To lastRow
      totalHeight += GetRowHeight(i)
    Next
    If totalHeight = 0 Then Exit Sub

    ' A picture larger than the range is scaled by the tighter ratio and centered along the other
    ' axis. For example, a 400x100 picture in a 200x100 range uses scale 0.5, so the 50-high image
    ' gets topOffset 25 and bottomOffset 75.
    If picWidth > totalWidth OrElse picHeight > totalHeight Then
      If picWidth / totalWidth > picHeight / totalHeight Then
        scaleFactor = totalWidth / picWidth
        leftOffset = 0
        rightOffset = 0
        startCol = firstCol
        endCol = lastCol + 1
        topOffset = CInt((totalHeight - picHeight * scaleFactor) / 2)
        bottomOffset = CInt(topOffset + picHeight * scaleFactor)
      Else
        scaleFactor = totalHeight / picHeight
        topOffset = 0
        bottomOffset = 0
        startRow = firstRow
        endRow = lastRow + 1
        leftOffset = CInt((totalWidth - picWidth * scaleFactor) / 2)
        rightOffset = CInt(leftOffset + picWidth * scaleFactor)
      End If
    Else
      ' A picture that fits keeps its size and is centered. For example, 100x50 in 200x100 gives
      ' offsets 50 to 150 across and 25 to 75 down.
      leftOffset = CInt((totalWidth - picWidth) / 2)
      rightOffset = leftOffset + picWidth
      topOffset = CInt((totalHeight - picHeight) / 2)
      bottomOffset = topOffset + picHeight
    End If

    ' startRow and endRow are still 0 unless the height-bound case set them. The pixel offsets are
    ' then turned into the anchor row and a fraction of its height in 1/256 units. For example,
    ' with five 20-pixel rows, topOffset 25 lands in the second row at (5 / 20) * 256 = 64.
    If startRow = 0 AndAlso endRow = 0 Then
      offsetPos = 0
      For i = firstRow To lastRow
        cellSize = GetRowHeight(i)
        If cellSize > 0 Then
          If topOffset >= offsetPos AndAlso topOffset <= offsetPos + cellSize Then
            startRow = i
            topOffset = CInt((topOffset - offsetPos) / cellSize * 256)
            Exit For
          End If
          offsetPos += cellSize
        End If
      Next
      ' If no row contains the top offset, the anchor falls back to firstRow.
      If startRow = 0 Then startRow = firstRow

      offsetPos = 0
      For i = firstRow To lastRow
        cellSize = GetRowHeight(i)
        If cellSize > 0 Then
          If bottomOffset >= offsetPos AndAlso bottomOffset <= offsetPos + cellSize Then
            endRow = i
            bottomOffset = CInt((bottomOffset - offsetPos) / cellSize * 256)
            Exit For
          End If
          offsetPos += cellSize
        End If
      Next

      ' When the bottom row was not found, the start row's height is used. A zero-height start row
      ' stretches the picture to one past lastRow.
      If endRow < startRow Then
        cellSize = GetRowHeight(startRow)
        If cellSize = 0 Then
          endRow = lastRow + 1
          bottomOffset = 0
        Else
          endRow = startRow
          bottomOffset = CInt(bottomOffset / cellSize * 256)
        End If
      End If
    End If

    ' Columns use the same search, but the fraction is in 1/1024 of the column width. For example,
    ' leftOffset 50 in a second 40-pixel column gives (10 / 40) * 1024 = 256.
    If startCol = 0 AndAlso endCol = 0 Then
      offsetPos = 0
      For i = firstCol To lastCol
        cellSize = GetColumnWidth(i)
        If cellSize > 0 Then
          If leftOffset >= offsetPos AndAlso leftOffset <= offsetPos + cellSize Then
            startCol = i
            leftOffset = CInt((leftOffset - offsetPos) / cellSize * 1024)
            Exit For
          End If
          offsetPos += cellSize
        End If
      Next
      If startCol = 0 Then startCol = firstCol

      offsetPos = 0
      For i = firstCol To lastCol
        cellSize = GetColumnWidth(i)
        If cellSize > 0 Then
          If rightOffset >= offsetPos AndAlso rightOffset <= offsetPos + cellSize Then
            endCol = i
            rightOffset = CInt((rightOffset - offsetPos) / cellSize * 1024)
            Exit For
          End If
          offsetPos += cellSize
        End If
      Next

      ' This is the column version of the same fallback used for rows.
      If endCol < startCol Then
        cellSize = GetColumnWidth(startCol)
        If cellSize = 0 Then
          endCol = lastCol + 1
          rightOffset = 0
        Else
          endCol = startCol
          rightOffset = CInt(rightOffset / cellSize * 1024)
        End If
      End If
    End If

    ' The shifts move the grid's anchor rows and columns to their place in the exported sheet. The
    ' offsets are passed unchanged.
    writer.AddPicture(startRow + rowShift, startCol + colShift, endRow + rowShift, endCol + colShift, leftOffset, topOffset, rightOffset, bottomOffset, key)

  End Sub

#End Region

End Class
End Namespace
