' Reorders grid rows and pastes at the selection. MoveRow takes one row out and reinserts it
' before a target index. It rotates _rowInfos and every column of _cellHandles in step, refuses
' the move when merged ranges are in the way, and then moves the selection onto the row's new
' index. PasteAtSelection works out a start row and column from SelectionRange and passes them to
' PasteFromClipboard.
Option Strict Off
Option Explicit On

Namespace SelraVex

    Partial Public Class Grid
        Inherits UserControl

        ''' <summary>
        ''' toRow is an insertion point: the row ends up just above the row that was at toRow.
        ''' Moving from 5 to 2 puts it at index 2, while moving from 2 to 6 puts it at index 5,
        ''' because removing the row frees a slot. Equal indexes, or toRow one past fromRow, leave
        ''' the order unchanged, hence the early exits.
        ''' </summary>
        Friend Sub MoveRow(ByVal fromRow As Integer, ByVal toRow As Integer)
            If fromRow <> toRow Then
                If fromRow = toRow - 1 Then
                    Return
                End If
                ' Editing is ended before any array is shifted, so it runs against the rows as
                ' they were before the move.
                EndEditing()
                Dim i As Integer
                Dim col As Integer
                Dim handle As Integer
                Dim rowInfo As RowInfo
                If toRow < fromRow Then
                    ' When the target lies below _layout.MinColumn, the move continues only if
                    ' _mergedRanges holds exactly one entry with all four bounds at zero; any
                    ' other content ends the method without changes.
                    If toRow < _layout.MinColumn Then
                        If UBound(_mergedRanges) <> 0 Then
                            Exit Sub
                        End If
                        If _mergedRanges(0).MinRow <> 0 Then
                            Return
                        End If
                        If _mergedRanges(0).EndRow <> 0 Then
                            Return
                        End If
                        If _mergedRanges(0).MinCol <> 0 Then
                            Return
                        End If
                        If _mergedRanges(0).EndColumn <> 0 Then
                            Return
                        End If
                    Else
                        ' Otherwise, any merged range whose EndColumn reaches the smaller of
                        ' _layout.MinColumn and toRow blocks the move.
                        For i = UBound(_mergedRanges) To LBound(_mergedRanges) Step -1
                            If _mergedRanges(i).EndColumn >= Math.Min(_layout.MinColumn, toRow) Then
                                Return
                            End If
                        Next
                    End If
                    ' The moved entry is saved first because the backward loop overwrites fromRow.
                    ' For example, moving from 5 to 2 copies 4 into 5, 3 into 4 and 2 into 3, and
                    ' then the saved entry goes to 2.
                    rowInfo = _rowInfos(fromRow)
                    For i = fromRow To toRow + 1 Step -1
                        _rowInfos(i) = _rowInfos(i - 1)
                    Next
                    _rowInfos(toRow) = rowInfo
                    ' Cols is inclusive, so every column from 0 through _layout.MaxRow moves with
                    ' the row.
                    For col = 0 To _layout.MaxRow
                        ' Each column of _cellHandles is rotated with the same loop as _rowInfos,
                        ' so cell handles stay paired with their row; each handle passes through
                        ' an Integer on the way.
                        handle = CInt(_cellHandles(col, fromRow))
                        For i = fromRow To toRow + 1 Step -1
                            _cellHandles(col, i) = _cellHandles(col, i - 1)
                        Next
                        _cellHandles(col, toRow) = CType(handle, IntPtr)
                    Next
                    ' The selection, SelectionRange and ActiveRange are collapsed onto the moved
                    ' row's new index, and the active cell and entered row refreshed from it, only
                    ' when _selection.MinCol is above zero.
                    If _selection.MinCol > 0 Then
                        _selection.MinCol = toRow
                        _selection.EndColumn = toRow
                        _layout.SelectionRange.MinCol = toRow
                        _layout.SelectionRange.EndColumn = toRow
                        _layout.ActiveRange.MinCol = toRow
                        _layout.ActiveRange.EndColumn = toRow
                        SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
                        SetEnteredRow(_layout.ActiveRange.MinCol)
                    End If
                Else
                    ' Moving down checks the merged ranges against fromRow, the upper end of the
                    ' span that shifts.
                    If fromRow < _layout.MinColumn Then
                        If UBound(_mergedRanges) <> 0 Then
                            Exit Sub
                        End If
                        If _mergedRanges(0).MinRow <> 0 Then
                            Return
                        End If
                        If _mergedRanges(0).EndRow <> 0 Then
                            Return
                        End If
                        If _mergedRanges(0).MinCol <> 0 Then
                            Return
                        End If
                        If _mergedRanges(0).EndColumn <> 0 Then
                            Return
                        End If
                    Else
                        For i = UBound(_mergedRanges) To LBound(_mergedRanges) Step -1
                            If _mergedRanges(i).EndColumn >= Math.Min(_layout.MinColumn, fromRow) Then
                                Return
                            End If
                        Next
                    End If
                    ' Entries after fromRow shift up by one. For example, moving from 2 to 6
                    ' copies 3 into 2, 4 into 3 and 5 into 4, and the saved entry lands at 5,
                    ' which is toRow minus one.
                    rowInfo = _rowInfos(fromRow)
                    For i = fromRow To toRow - 2
                        _rowInfos(i) = _rowInfos(i + 1)
                    Next
                    _rowInfos(toRow - 1) = rowInfo
                    For col = 0 To _layout.MaxRow
                        handle = CInt(_cellHandles(col, fromRow))
                        For i = fromRow To toRow - 2
                            _cellHandles(col, i) = _cellHandles(col, i + 1)
                        Next
                        _cellHandles(col, toRow - 1) = CType(handle, IntPtr)
                    Next
                    ' Same retargeting as the upward case, using toRow minus one as the new index.
                    If _selection.MinCol > 0 Then
                        _selection.MinCol = toRow - 1
                        _selection.EndColumn = toRow - 1
                        _layout.SelectionRange.MinCol = toRow - 1
                        _layout.SelectionRange.EndColumn = toRow - 1
                        _layout.ActiveRange.MinCol = toRow - 1
                        _layout.ActiveRange.EndColumn = toRow - 1
                        SetActiveCell(_layout.ActiveRange.MinCol, _layout.ActiveRange.MinRow)
                        SetEnteredRow(_layout.ActiveRange.MinCol)
                    End If
                End If
            End If
        End Sub

        Friend Function PasteAtSelection() As Boolean
            Dim col As Integer
            ' The row comes from the MinCol and EndColumn ends of SelectionRange, and the column
            ' from its MinRow and EndRow ends. Each is picked by ChooseInt on whether the first
            ' end is below the second, and both are then handed to PasteFromClipboard.
            Dim row As Integer = Rendering.GridHelpers.ChooseInt((_layout.SelectionRange.MinCol < _layout.SelectionRange.EndColumn), _layout.SelectionRange.MinCol, _layout.SelectionRange.EndColumn)
            col = Rendering.GridHelpers.ChooseInt((_layout.SelectionRange.MinRow < _layout.SelectionRange.EndRow), _layout.SelectionRange.MinRow, _layout.SelectionRange.EndRow)
            PasteFromClipboard(row, col, True)
        End Function

    End Class

End Namespace
