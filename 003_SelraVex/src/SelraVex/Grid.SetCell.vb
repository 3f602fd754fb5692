' The partial Grid class writes chart or serial payloads into single cells, resizes the column
' dimension of the cell store, and sets each column's format from a bound property's type.
' SetCellValue and SetCellImage follow one sequence: check the bounds and handle, load the cell,
' rewrite its flag bits and formula, store it, repaint it, resync _currentCell, then raise
' CellChanging followed by CellChange. SetColumnCount keeps _layout.MaxRow, _columnInfos and the
' column-first _cellHandles array in step, and restores all three if an allocation step throws.
' ConfigureColumn resets a column's format fields and, when a data source exists, sets them from
' the property type and writes the header cell in row 0.
Imports System.ComponentModel

Namespace SelraVex
    Partial Public Class Grid
        Inherits UserControl

        ''' <summary>
        ''' Cap on the last column index SetColumnCount accepts; if count - 1 is above it, the call
        ''' returns without changing anything.
        ''' </summary>
        Private Const MaxIndex As Integer = 10000000

        ''' <summary>
        ''' In this class both events are raised only after the cell has been stored, with
        ''' CellChanging first, so handlers of either event already see the new contents.
        ''' </summary>
        Public Event CellChange As CellChangeEventHandler
        Public Event CellChanging As CellChangingEventHandler

        ' Bound number columns take the mask and decimals of their type (ConfigureColumn).
        Private _useTypedAlignment As Boolean = True

        ' Columns properties

        Private Sub SetCellValue(ByVal row As Integer, ByVal col As Integer, _
            ByVal hasChart As Boolean, ByVal chartFormula As String)
            ' Sets or clears the chart payload of one cell; a call that fails the checks below
            ' returns without storing anything or raising events.
            Dim cell As New CellInfo

            If row >= _layout.MinColumn Then
                If col >= _layout.MinRow Then
                    ' A negative handle skips the cell; a zero handle, which new columns get, goes
                    ' through.
                    If _cellHandles(col, row).ToInt64 >= 0 Then
                        LoadCellData(row, col, cell, False, True)

                        ' Turn the chart and serial bits off
                        cell.Flags = CByte(cell.Flags And 159)

                        ' Worked flags: 101 And 159 gives 5, which drops bits 32 and 64; with a
                        ' chart, Or 32 then gives 37.
                        If hasChart Then
                            ' Turn the chart bit on
                            cell.Flags = CByte(cell.Flags Or 32)
                            cell.Formula = chartFormula
                        Else
                            ' Without a chart the formula is emptied, so any serial text the cell
                            ' held is dropped as well.
                            cell.Formula = ""
                        End If

                        StoreCell(cell, False)
                        Try
                            ' A repaint failure is swallowed so that the stored change stands and
                            ' both events still fire.
                            RefreshCell(cell)
                        Catch
                        End Try

                        ' Keep the current cell in sync with the modified cell.
                        If _currentCell.Row = cell.Row AndAlso _
                            _currentCell.Column = cell.Column Then
                            ' The loaded copy replaces _currentCell, so later reads of the current
                            ' cell see the new flags and formula.
                            _currentCell = cell
                        End If

                        ' Raise Events
                        RaiseEvent CellChanging(Me, New SelraVex.Grid.CellChangingEventArgs(row, _
                            col))
                        RaiseEvent CellChange(Me, _
                           New SelraVex.Grid.CellChangeEventArgs(row, col))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets a column's format from the bound property's type and writes the header cell with
        ''' that property's name.
        ''' </summary>
        Private Sub ConfigureColumn(ByVal column As Integer, ByVal descriptor As System.ComponentModel.PropertyDescriptor)
            Dim headerCell As CellInfo
            Dim headerStyle As CellStyle2

            ' These resets run even when a data source is absent, so an unbound column ends up
            ' with cleared format fields.
            _columnInfos(column).IsBindable = True
            _columnInfos(column).Kind2 = 0
            ' Mask 240 keeps the high four bits and clears the low four; for example 53 becomes
            ' 48, and the numeric branches then Or 3 to give 51.
            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment And 240)  'Clear the format flags
            _columnInfos(column).FormatKind = 0
            _columnInfos(column).DecimalPlaces = 0

            ' Fill ColumnInfo default cell format
            If HasNoDataSource = False Then
                ' Any non-list type is configured, and so is a list type that an Image converter
                ' can convert from; every other list type is marked not bindable.
                If Not GetType(System.Collections.IList).IsAssignableFrom(descriptor.PropertyType) OrElse _
                    TypeDescriptor.GetConverter(GetType(Image)).CanConvertFrom(descriptor.PropertyType) Then
                    Dim propertyType As System.Type = descriptor.PropertyType
                    ' In typed mode the integral types get FormatKind 6 with 0 decimals, and
                    ' Decimal, Single and Double get FormatKind 6 with 2 decimals.
                    If _useTypedAlignment = True Then
                        If propertyType Is GetType(System.Byte) Then
                            ' Byte
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 0
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.Int16) Then
                            ' Short
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 0
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.Int32) Then
                            ' Integer
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 0
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.Int64) Then
                            ' Long
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 0
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.Decimal) Then
                            ' Decimal
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 2
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.Single) Then
                            ' Single
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 2
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.Double) Then
                            ' Double
                            _columnInfos(column).FormatKind = 6
                            _columnInfos(column).DecimalPlaces = 2
                            _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                        ElseIf propertyType Is GetType(System.DateTime) Then
                            ' DateTime sets Kind2 to 3 and Boolean to 2; other types keep the
                            ' values reset above.
                            _columnInfos(column).Kind2 = 3
                        ElseIf propertyType Is GetType(System.Boolean) Then
                            _columnInfos(column).Kind2 = 2
                        End If
                    ElseIf propertyType Is GetType(System.Byte) Then
                        ' Without typed alignment, numeric types only set the low alignment bits
                        ' to 3, and FormatKind and DecimalPlaces stay 0.
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.Int16) Then
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.Int32) Then
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.Int64) Then
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.Decimal) Then
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.Single) Then
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.Double) Then
                        _columnInfos(column).Alignment = CByte(_columnInfos(column).Alignment Or 3)
                    ElseIf propertyType Is GetType(System.DateTime) Then
                        _columnInfos(column).Kind2 = 3
                    ElseIf propertyType Is GetType(System.Boolean) Then
                        _columnInfos(column).Kind2 = 2
                    End If
                Else
                    _columnInfos(column).IsBindable = False
                End If

                ' The header cell is written whenever a data source exists, even when the column
                ' was just marked not bindable.
                headerCell = New CellInfo
                headerCell.Row = 0
                headerCell.Column = column
                headerCell.Formula = descriptor.Name

                headerStyle = _styleTable(0)
                ' Whatever the low four bits of BoxLeft held, they end up as 10 (2 Or 8); for
                ' example 55 becomes 48, then 58.
                headerStyle.BoxLeft = CByte(headerStyle.BoxLeft And 240)
                headerStyle.BoxLeft = CByte(headerStyle.BoxLeft Or 2)
                headerStyle.BoxLeft = CByte(headerStyle.BoxLeft Or 8)

                ' StoreCell gets True for this header cell, while the cell edits in this class
                ' pass False.
                headerCell.StyleIndex = GetStyleIndex(headerStyle)
                StoreCell(headerCell, True)
            End If
        End Sub

        ''' <summary>
        ''' Sets the number of columns; shrinking goes to DeleteColumnsCore, and growing reallocates
        ''' both column arrays.
        ''' </summary>
        Private Sub SetColumnCount(ByVal count As Integer)
            Dim oldLastColumn As Integer, columnIndex As Integer
            'dimensions
            Dim firstUpper As Integer, secondUpper As Integer
            Dim oldHandles(,) As IntPtr
            Dim resizeError As System.Exception
            Dim allocError As System.Exception
            ' A count of 0 gives -1, which fails the next check, so the call does nothing.
            Dim lastColumn As Integer = count - 1

            If lastColumn <= MaxIndex Then
                If lastColumn >= 0 Then
                    ' If it is a decrement inside the present range
                    If lastColumn < _layout.MaxRow Then
                        ' Only a strict decrease deletes columns; an equal count takes the growth
                        ' branch, where the fill and copy loops still run but the sizes stay the
                        ' same.
                        DeleteColumnsCore(lastColumn + 1, _layout.MaxRow)
                    Else
                        ' Example: MaxRow 2 and count 5 give oldLastColumn 2 and lastColumn 4, so
                        ' columns 3 and 4 get default properties below.
                        oldLastColumn = _layout.MaxRow
                        _layout.MaxRow = lastColumn

                        ' Redimension Column properties
                        Try
                            ReDim Preserve _columnInfos(lastColumn)
                        Catch resizeError
                            ' MaxRow is restored before returning so that it never points past the
                            ' end of _columnInfos.
                            _layout.MaxRow = oldLastColumn

                            ' Resize original array
                            ReDim Preserve _columnInfos(oldLastColumn)
                            Exit Sub
                        End Try

                        ' Fill the column properties of the new added columns
                        Dim rowIndex As Integer

                        ' New columns start visible, bindable and at the default width; the
                        ' existing columns keep their properties.
                        For columnIndex = (oldLastColumn + 1) To _layout.MaxRow
                            _columnInfos(columnIndex).CellWidth = CInt(_defaultColumnWidth)
                            _columnInfos(columnIndex).Visible = True
                            _columnInfos(columnIndex).IsBindable = True
                        Next

                        'Redimension the Cell Array
                        firstUpper = UBound(_cellHandles, 1)
                        ' The row bound is kept, so the new handle array changes only in its
                        ' column dimension.
                        secondUpper = UBound(_cellHandles, 2)
                        Try
                            ' The backup clone lets the handle array be restored if the allocation
                            ' below throws.
                            oldHandles = CType(_cellHandles.Clone, IntPtr(,))
                        Catch resizeError
                            _layout.MaxRow = oldLastColumn
                            ReDim Preserve _columnInfos(oldLastColumn)
                            Exit Sub
                        End Try

                        Try
                            ' ReDim Preserve can only resize the last dimension, and columns are
                            ' the first dimension here, so a fresh array is allocated and the old
                            ' handles are copied back by hand. New columns keep IntPtr.Zero, which
                            ' passes the non-negative handle check in SetCellValue and
                            ' SetCellImage.
                            ReDim _cellHandles(lastColumn, secondUpper)
                        Catch allocError
                            _layout.MaxRow = oldLastColumn

                            ReDim Preserve _columnInfos(oldLastColumn)
                            ' Restores the handles from the backup, along with MaxRow and
                            ' _columnInfos, so a failed grow leaves the grid as it was.
                            _cellHandles = CType(oldHandles.Clone, IntPtr(,))
                            Exit Sub
                        End Try

                        ' Copy the old cell handles
                        For columnIndex = 0 To oldLastColumn
                            ' Rows 0 through _layout.MaxColumn of each old column are copied; new
                            ' columns keep their zero handles.
                            For rowIndex = 0 To _layout.MaxColumn
                                _cellHandles(columnIndex, rowIndex) = oldHandles(columnIndex, rowIndex)
                            Next
                        Next

                        ' Deallocate array
                        oldHandles = Nothing
                    End If

                    ' Resets horizontal scrolling when the first scrollable column is beyond the
                    ' new last column.
                    If FirstScrollableColumn > _layout.MaxRow Then
                        FirstScrollableColumn = _layout.MinRow
                        GetHorizontalScrollBar().Value = 0
                    End If

                    If _selection.MinRow > _layout.MaxRow OrElse _
                            _selection.EndRow > _layout.MaxRow Then
                        ' A selection that reaches past the last column is cleared to -1 in all
                        ' four bounds.
                        SetRange(_selection, -1, -1, -1, -1)
                    End If

                    RefreshLayout()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets or clears a cell's serial text; it follows the same checks, store, repaint and
        ''' events as SetCellValue.
        ''' </summary>
        Friend Sub SetCellImage(ByVal row As Integer, _
           ByVal col As Integer, ByVal text As String)
            Dim cell As New CellInfo

            If row >= _layout.MinColumn Then
                If col >= _layout.MinRow Then
                    If _cellHandles(col, row).ToInt64 >= 0 Then
                        LoadCellData(row, col, cell, False, True)

                        If (cell.Flags And 32) <> 0 Then
                            ' Any existing chart is removed through RemoveChart before the flag
                            ' bits are cleared.
                            RemoveChart(cell.Row, cell.Column)
                        End If

                        ' Turn the chart and serial bits off
                        cell.Flags = CByte(cell.Flags And 159)

                        ' Len returns 0 for both Nothing and an empty string, so either one clears
                        ' the formula and leaves the serial bit off.
                        If Len(text) = 0 Then
                            cell.Formula = text
                        Else
                            ' Turn the serial bit on
                            cell.Flags = CByte(cell.Flags Or 64)
                            ' Non-empty text sets bit 64 and becomes the formula; the chart bit
                            ' stays cleared, so the cell cannot hold both payloads.
                            cell.Formula = text
                        End If

                        StoreCell(cell, False)
                        Try
                            RefreshCell(cell)
                        Catch
                        End Try

                        ' Keep the current cell in sync with the modified cell.
                        If _currentCell.Row = cell.Row AndAlso _
                            _currentCell.Column = cell.Column Then
                            _currentCell = cell
                        End If

                        ' Raise Events
                        RaiseEvent CellChanging(Me, New SelraVex.Grid.CellChangingEventArgs(row, _
                            col))
                        RaiseEvent CellChange(Me, _
                           New SelraVex.Grid.CellChangeEventArgs(row, col))
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
