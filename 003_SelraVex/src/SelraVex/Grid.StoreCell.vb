Option Strict On
Option Explicit On

Imports ExcelExport
Imports SelraVex.Controls
Imports SelraVex.Messages
Imports NativeInterop

Namespace SelraVex
Partial Public Class Grid
  Inherits UserControl

  Private CanEdit As Boolean
  Private _isEditing2 As Boolean
  Private _imageList As Images

#Region "File Helpers"

  ' Reads a font from the file
  '
  Private Function ReadFont(ByVal VBXFile As Integer) As Font
    Dim Bold, Italic, Strikeout, Underline As Boolean
    Dim Style As FontStyle
    Dim FontNameLen As Short
    Dim FontSize As Single
    Dim FontName As String

    ' The field order must match WriteFont: size, four style flags, a Short name length, then the
    ' name characters.
    FileGet(VBXFile, FontSize)
    FileGet(VBXFile, Bold)
    FileGet(VBXFile, Italic)
    FileGet(VBXFile, Underline)
    FileGet(VBXFile, Strikeout)
    FileGet(VBXFile, FontNameLen)
    ' The buffer length decides how many characters FileGet reads, so it is sized from the stored
    ' length first.
    FontName = Space(FontNameLen)
    FileGet(VBXFile, FontName, , False)

    Style = FontStyle.Regular
    If Bold Then Style = Style Or FontStyle.Bold
    If Italic Then Style = Style Or FontStyle.Italic
    If Underline Then Style = Style Or FontStyle.Underline
    If Strikeout Then Style = Style Or FontStyle.Strikeout

    Return New Font(FontName, FontSize, Style)

  End Function

  'String written using 2 bytes for length info
  '
  Private Function ReadString(ByVal VBXFile As Integer) As String
    Dim Len As Short

    FileGet(VBXFile, Len)
    Dim Buf As String = Space(Len)
    ' A zero length reads nothing further and returns an empty string, so a Nothing written by
    ' WriteString comes back as "".
    If Len > 0 Then FileGet(VBXFile, Buf, , False)
    Return Buf

  End Function

  ' Write a color in the file
  '
  Private Sub WriteColor(ByVal VBXFile As Integer, ByVal C As Color)

    Dim Gamma As ColorRecord
    Dim sTypeGamma As Integer

    ' IsKnownColor tells the reader whether ColorValue holds a KnownColor value or a packed ARGB value.
    If C.IsKnownColor OrElse C.IsNamedColor OrElse C.IsSystemColor Then sTypeGamma = 1 Else sTypeGamma = 0
    Gamma.IsKnownColor = (sTypeGamma <> 0)
    If Gamma.IsKnownColor Then
      Gamma.ColorValue = CInt(C.ToKnownColor)
    Else
      Gamma.ColorValue = C.ToArgb
    End If
    FilePut(VBXFile, Gamma)

  End Sub

  ' Writes a font in the file
  '
  Private Sub WriteFont(ByVal VBXFile As Integer, ByVal FontPref As Font)
    FilePut(VBXFile, FontPref.Size)
    FilePut(VBXFile, FontPref.Bold)
    FilePut(VBXFile, FontPref.Italic)
    FilePut(VBXFile, FontPref.Underline)
    FilePut(VBXFile, FontPref.Strikeout)
    FilePut(VBXFile, CShort(NativeMethods.lstrlenA(FontPref.Name)))
    FilePut(VBXFile, FontPref.Name, , False)
  End Sub

  ' String written using 2 bytes for length info
  '
  Private Sub WriteString(ByVal VBXFile As Integer, ByVal VBXString As String)

    If (VBXString Is Nothing) Then
      FilePut(VBXFile, CShort(0))
    Else
      ' The length prefix is written as a Short to match the Short that ReadString reads first.
      FilePut(VBXFile, CShort(NativeMethods.lstrlenA(VBXString)))
      FilePut(VBXFile, VBXString, , False)
    End If

  End Sub

#End Region

#Region "Private Definitions"

  ' Writes the data of a single cell into its memory block.
  '
  Private Sub StoreCell(ByRef pGrid As CellInfo, Optional ByVal raiseTextEvent As Boolean = True)

    Dim blank As Boolean
    Dim TagBytes() As Byte
    Dim Cancel As Boolean
    Dim CommentBytes(), TextBytes() As Byte
    Dim TempCell As IntPtr
    Dim TextEncoder As System.Text.UnicodeEncoding
    Dim l(4) As Short

    TextBytes = New Byte() {}
    CommentBytes = New Byte() {}
    TagBytes = New Byte() {}
    TextEncoder = New System.Text.UnicodeEncoding
    Cancel = False

    If (pGrid.Row < 0) Then Exit Sub
    If (pGrid.Column < 0) Then Exit Sub
    If (pGrid.Row > _layout.MaxColumn) Then Exit Sub
    If (pGrid.Column > _layout.MaxRow) Then Exit Sub
    If (_cellHandles(pGrid.Column, pGrid.Row).ToInt64() < 0) Then Exit Sub

    ' Text is kept in the block only when there is no data source, the row lies before MinColumn
    ' or the column is 0. Other bound cells send their text to the data source, and l(2) stays 0.
    If HasNoDataSource OrElse (pGrid.Row < _layout.MinColumn) OrElse pGrid.Column = 0 Then
      If raiseTextEvent Then
        Dim e As New SetCellTextEventArgs(pGrid.Row, pGrid.Column, pGrid.Formula, False)
        RaiseEvent SetCellText(Me, e)
        Cancel = e.Cancel
      End If

      If pGrid.Formula Is Nothing Then
        l(2) = 0
      ElseIf Cancel Then
        l(2) = 0
      Else
        TextBytes = TextEncoder.GetBytes(pGrid.Formula)
        ' Capping at index 32765 keeps 32766 bytes. That count is even, fits the Short length and
        ' never cuts a UTF-16 code unit in half.
        If UBound(TextBytes) > 32765 Then
          ReDim Preserve TextBytes(32765)
        End If
        l(2) = CShort(1 + UBound(TextBytes))
      End If
    ElseIf CanEdit Then

      'Update the data source
      Try
        ' The list index is Row minus MinColumn. Any exception here is swallowed, so a failed
        ' write leaves the source unchanged without notice.
        Dim typ As Type = _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).PropertyType
        If typ Is GetType(Boolean) Then
          ' Only exactly "TRUE" or "1" counts as True. Any other text, including "true", writes
          ' False.
          If pGrid.Formula = "TRUE" OrElse LCase(pGrid.Formula) = "1" Then
            _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), True)
          Else
            _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), False)
          End If
        Else

          ' Empty text becomes DBNull when flag &H10 is set or the field is not a String.
          ' Otherwise an empty String field receives "".
          If (Len(pGrid.Formula) = 0) Then
            If ((pGrid.Flags And &H10) <> 0) Then blank = True
            If Not (typ Is GetType(String)) Then blank = True
          End If

          If blank Then
            _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), DBNull.Value)
          Else

            ' A value that does not parse as the field type is dropped, and the source keeps its
            ' old value.
            If typ Is GetType(Int16) Then
              Dim i As Int16
              If Int16.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Integer) Then
              Dim i As Integer
              If Integer.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Int64) Then
              Dim i As Int64
              If Int64.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Single) Then
              Dim i As Single
              If Single.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Double) Then
              Dim i As Double
              If Double.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Decimal) Then
              Dim i As Decimal
              If Decimal.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(Byte) Then
              Dim i As Byte
              If Byte.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            ElseIf typ Is GetType(System.DateTime) Then
              Dim i As System.DateTime
              If System.DateTime.TryParse(pGrid.Formula, i) Then _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), i)
            Else
              _currencyManager.GetItemProperties()(_columnInfos(pGrid.Column).FieldIndex).SetValue(_currencyManager.List(CInt(pGrid.Row - _layout.MinColumn)), pGrid.Formula)
            End If
          End If

        End If

      Catch ex As Exception
      End Try

    End If

    l(0) = pGrid.StyleIndex
    l(1) = pGrid.FontIndex

    If pGrid.Comment Is Nothing Then
      l(3) = 0
    Else
      CommentBytes = TextEncoder.GetBytes(pGrid.Comment)
      If UBound(CommentBytes) > 32765 Then
        ReDim Preserve CommentBytes(32765)
      End If
      l(3) = CShort(1 + UBound(CommentBytes))
    End If

    If pGrid.Tag Is Nothing Then
      l(4) = 0
    Else
      TagBytes = TextEncoder.GetBytes(pGrid.Tag)
      If UBound(TagBytes) > 32765 Then
        ReDim Preserve TagBytes(32765)
      End If
      l(4) = CShort(1 + UBound(TagBytes))
    End If

    ' A cell with no style, font, text, comment, tag, barcode type or chart, with flag &H80 clear and
    ' low nibble 6, needs no block. The block is freed and the method returns before DisplayText or
    ' HasValue are set.
    If (l(0) = 0 AndAlso l(1) = 0 AndAlso l(2) = 0 AndAlso l(3) = 0 AndAlso l(4) = 0 AndAlso pGrid.BarcodeType = 0 AndAlso (pGrid.Flags And &HA0) = 0 AndAlso (pGrid.Flags And &HF) = 6) Then
      If _cellHandles(pGrid.Column, pGrid.Row).ToInt64() > 0 Then
        _cellHandles(pGrid.Column, pGrid.Row) = MessageTable.FreeBlock(_cellHandle, _cellHandles(pGrid.Column, pGrid.Row))
        Exit Sub
      End If
    Else

      If _cellHandles(pGrid.Column, pGrid.Row).ToInt64() > 0 Then MessageTable.FreeBlock(_cellHandle, _cellHandles(pGrid.Column, pGrid.Row))

      ' The block size is the 12-byte header plus the three byte counts. For example, formula "AB"
      ' with no comment or tag needs 12 + 4 = 16 bytes.
      _cellHandles(pGrid.Column, pGrid.Row) = MessageTable.AllocBlock(_cellHandle, 12 + l(2) + l(3) + l(4))

      ' If allocation fails nothing is copied, yet DisplayText and Stored are still updated below.
      If _cellHandles(pGrid.Column, pGrid.Row).ToInt64() > 0 Then

        TempCell = _cellHandles(pGrid.Column, pGrid.Row)
        ' The five Shorts (style, font, text, comment, tag) fill the first 10 bytes,
        ' which equals GripHeight. BarcodeType and Flags follow as one byte each, so the fixed
        ' header is 12 bytes.
        RtlMoveMemory(TempCell, l, GripHeight)
        TempCell = OffsetPointer(TempCell, GripHeight)
        RtlMoveMemory(TempCell, pGrid.BarcodeType, 1)
        TempCell = OffsetPointer(TempCell, 1)
        RtlMoveMemory(TempCell, pGrid.Flags, 1)
        TempCell = OffsetPointer(TempCell, 1)

        If l(2) > 0 Then
          RtlMoveMemory(TempCell, TextBytes, l(2))
          TempCell = OffsetPointer(TempCell, l(2))
        End If

        If l(3) > 0 Then
          RtlMoveMemory(TempCell, CommentBytes, l(3))
          TempCell = OffsetPointer(TempCell, l(3))
        End If

        If l(4) > 0 Then RtlMoveMemory(TempCell, TagBytes, l(4))

      End If

      pGrid.DisplayText = FormatCellText(pGrid.Row, pGrid.Column, pGrid.Flags, pGrid.Formula)

      If pGrid.Row = _currentCell.Row AndAlso pGrid.Column = _currentCell.Column Then

        'Make sure the current cell buffer has all the data.
        '
        _currentCell.Comment = pGrid.Comment
        _currentCell.Formula = pGrid.Formula
        _currentCell.DisplayText = pGrid.DisplayText
        _currentCell.Tag = pGrid.Tag
        _currentCell.Flags = pGrid.Flags
        _currentCell.BarcodeType = pGrid.BarcodeType
        _currentCell.FontIndex = pGrid.FontIndex
        _currentCell.StyleIndex = pGrid.StyleIndex

      End If

      pGrid.HasValue = True

    End If

  End Sub

  ' Changes the stored style and font indexes of a single cell.
  '
  Private Sub SetCellDimensions(ByVal nRow As Integer, ByVal nCol As Integer, ByVal cx As Short, ByVal cy As Short)

    Dim TempCell As IntPtr

    If (nRow < 0) Then Exit Sub
    If (nCol < 0) Then Exit Sub
    If (nRow > _layout.MaxColumn) Then Exit Sub
    If (nCol > _layout.MaxRow) Then Exit Sub
    If (_cellHandles(nCol, nRow).ToInt64() < 0) Then Exit Sub

    If _cellHandles(nCol, nRow) = IntPtr.Zero Then

      If (cx > 0) OrElse (cy > 0) Then

        _cellHandles(nCol, nRow) = MessageTable.AllocBlock(_cellHandle, 12)

        TempCell = _cellHandles(nCol, nRow)
        If TempCell.ToInt64() > 0 Then

          Dim l(5) As Short

          l(0) = cx
          l(1) = cy
          ' 1536 is &H0600. Read little-endian as the last two header bytes, it gives BarcodeType 0
          ' and Flags 6, the same default state that StoreCell treats as empty.
          l(5) = 1536S

          If nRow = _currentCell.Row AndAlso nCol = _currentCell.Column Then _currentCell.Flags = 6

          RtlMoveMemory(TempCell, l, 12)

        End If

      End If

    ElseIf cx = 0 AndAlso cy = 0 Then

      ' Clearing both goes through StoreCell so that an otherwise empty block is freed.
      ' raiseTextEvent is False, so no SetCellText event fires.
      Dim CellData As New CellInfo
      LoadCellData(nRow, nCol, CellData, False, True)
      CellData.StyleIndex = 0S
      CellData.FontIndex = 0S

      StoreCell(CellData, False)

    Else

      TempCell = _cellHandles(nCol, nRow)

      ' An existing block is updated in place, because style and font are the first two Shorts
      ' of the header.
      RtlMoveMemory(TempCell, cx, 2)
      TempCell = OffsetPointer(TempCell, 2)
      RtlMoveMemory(TempCell, cy, 2)

    End If

    ' This runs even when no block was allocated, so the current cell is marked stored with the
    ' new indexes.
    If nRow = _currentCell.Row AndAlso nCol = _currentCell.Column Then

      _currentCell.StyleIndex = cx
      _currentCell.FontIndex = cy
      _currentCell.HasValue = True

    End If

  End Sub

  'Writes the text of a single cell and refreshes the cell and its editor.
  '
  Private Sub SetCellText2(ByVal nCol As Integer, ByVal nRow As Integer, ByVal cString As String)

    Dim pGrid As New CellInfo

    ' Here nCol carries the row and nRow the column. _cellHandles is indexed (column, row), and
    ' _currentCell.Row is compared with nCol.
    If _cellHandles(nRow, nCol).ToInt64() < 0 Then Exit Sub

    LoadCellData(nCol, nRow, pGrid, False, True)

    ' Flags &H20 or &H40 block the change entirely, and no events are raised.
    If (pGrid.Flags And &H20) <> 0 Then Exit Sub
    If (pGrid.Flags And &H40) <> 0 Then Exit Sub

    ' Unchanged text returns early, so CellChanging and CellChange fire only for real edits.
    If pGrid.Formula = cString Then Exit Sub
    pGrid.Formula = cString
    StoreCell(pGrid, True)

    If nCol < _layout.MinColumn OrElse nRow < _layout.MinRow Then
      Redraw()
    Else
      ' Bound cells are reloaded so the painted value is the one the data source accepted.
      If Not HasNoDataSource Then LoadCellData(pGrid.Row, pGrid.Column, pGrid, False, True)
      RefreshCell(pGrid)
    End If

    If _currentCell.Row = nCol AndAlso _currentCell.Column = nRow Then

      LoadCellData(nCol, nRow, _currentCell, False, True)

      Dim f As Byte = CByte(_currentCell.Flags And &HF)
      ' Low nibble 6 means the cell takes its editor kind from the column's Kind2.
      If f = 6 Then f = _columnInfos(_currentCell.Column).Kind2

      Select Case f

        Case 0, 5, 6, 9, 10
          GetTextEditor().Text = cString : GetTextEditor().SetSelectionStart(Len(cString))

        Case 1
          If (_currentCell.Flags And &HF) = 6 Then
            Dim Combo As ComboEditor = FindColumnHeader(nRow)
            If Combo IsNot Nothing Then Combo.Text = cString : Combo.SetSelectionStart(Len(cString))
          Else
            GetColumnModel().Text = cString : GetColumnModel().SetSelectionStart(Len(cString))
          End If

        Case 3, 7, 8
          ' The caret goes to the end of the editor's own text, which can differ in length from
          ' cString.
          GetCalendarEditor().Text = cString : GetCalendarEditor().SetEditorSelectionStart(Len(GetCalendarEditor().GetEditorText()))

        Case 4
          GetRowModel().Text = cString
          GetRowModel().SetSelectionStart(Len(cString))

      End Select

      _isEditing2 = False

    End If

    RaiseEvent CellChanging(Me, New CellChangingEventArgs(nCol, nRow))
    RaiseEvent CellChange(Me, New CellChangeEventArgs(nCol, nRow))

  End Sub

  ''' <summary>
  ''' The default fill 16777215 is &amp;HFFFFFF, which is white as a Win32 color value.
  ''' </summary>
  Private Sub SetCellFormat(ByVal hdc As Integer, ByVal rc As NativeMethods.Rect, Optional ByVal fillColor As Integer = 16777215)

    Rendering.GridHelpers.FillRectangleArea(hdc, rc, fillColor)

  End Sub

  ' Places the picture of a cell range in the exported workbook,
  ' scaled to fit the range when requested.
  '
  Private Sub DrawCellImage(ByVal writer As BiffWorkbookWriter, ByVal firstRow As Integer, ByVal firstCol As Integer, ByVal lastRow As Integer, ByVal lastCol As Integer, ByVal rowShift As Integer, ByVal colShift As Integer, ByVal placement As Byte, ByVal key As String)

    Dim startCol, endCol, totalHeight, totalWidth As Integer
    Dim scaleFactor As Double
    Dim leftOffset, rightOffset, topOffset, bottomOffset, i, picHeight, picWidth As Integer
    Dim bmp As Bitmap
    Dim offsetPos, startRow, endRow, cellSize As Integer

    Try
      Dim img As ImageItem = _imageList.Item(key)
      ' Only image formats 5 and 6 are placed. A missing key or any lookup error skips the picture
      ' silently.
      If img.GetFormat() <> 5 AndAlso img.GetFormat() <> 6 Then Exit Sub
      bmp = img.Picture
      img = Nothing
    Catch ex As Exception
      Exit Sub
    End Try

    If bmp Is Nothing Then Exit Sub

    ' With both placement bit pairs clear, the picture is stretched from the first cell to one
    ' past the last, with zero offsets.
    If (placement And 3) = 0 AndAlso (placement And 12) / 4 = 0 Then
      writer.AddPicture(firstRow + rowShift, firstCol + colShift, lastRow + 1 + rowShift, lastCol + 1 + colShift, 0, 0, 0, 0, key)
      Exit Sub
    End If

    picWidth = bmp.Width
    picHeight = bmp.Height
    ' This guards the divisions by picture size below.
    If picWidth = 0 Then Exit Sub
    If picHeight = 0 Then Exit Sub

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

    ' The picture is only shrunk, never enlarged, and keeps its aspect ratio. The side with the
    ' larger overflow ratio fills the range. For example, 200x100 into 100x100 gives scale 0.5,
    ' height 50, top 25, bottom 75.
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
      ' A picture that fits is centred unscaled. For example, 40x20 in 100x60 gives left 30, right
      ' 70, top 20, bottom 40.
      leftOffset = CInt((totalWidth - picWidth) / 2)
      rightOffset = leftOffset + picWidth
      topOffset = CInt((totalHeight - picHeight) / 2)
      bottomOffset = topOffset + picHeight
    End If

    ' Zero startRow and endRow mean the fit step did not pin the rows to the range edges, so the
    ' pixel offsets are converted to a row and a fraction.
    If startRow = 0 AndAlso endRow = 0 Then
      offsetPos = 0
      For i = firstRow To lastRow
        cellSize = GetRowHeight(i)
        ' Rows of zero height are skipped so a hidden row never takes the anchor.
        If cellSize > 0 Then
          If topOffset >= offsetPos AndAlso topOffset <= offsetPos + cellSize Then
            startRow = i
            ' Row offsets are in 1/256 of the row height. For example, 25 px into rows of 20 px
            ' lands in the second row at (5 / 20) * 256 = 64.
            topOffset = CInt((topOffset - offsetPos) / cellSize * 256)
            Exit For
          End If
          offsetPos += cellSize
        End If
      Next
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

    If startCol = 0 AndAlso endCol = 0 Then
      offsetPos = 0
      For i = firstCol To lastCol
        cellSize = GetColumnWidth(i)
        If cellSize > 0 Then
          If leftOffset >= offsetPos AndAlso leftOffset <= offsetPos + cellSize Then
            startCol = i
            ' Column offsets use 1/1024 of the column width instead of 1/256.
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

    writer.AddPicture(startRow + rowShift, startCol + colShift, endRow + rowShift, endCol + colShift, leftOffset, topOffset, rightOffset, bottomOffset, key)

  End Sub

#End Region

End Class
End Namespace
