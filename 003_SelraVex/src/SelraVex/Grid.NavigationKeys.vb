' Turns a navigation key into a target position in the ByRef pair m and o, or, for a Shift
' extension with multi-select on, changes _layout.SelectionRange in place. Each key branch reads
' the current position from _layout.ActiveRange, _selectedRow, _selectedCol and _currentCell, and
' the bounds from _layout. It then scans for the nearest index that GetRowHeight reports above
' zero (for m) or that IsColumnSelectable accepts (for o). A Shift extension applies its change
' through SetRange or ExpandToMerges, calls ScrollToCell for the edge it moved, redraws if needed
' and returns False. Tab is rewritten as Enter, Left or Right and handled by a recursive call.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports SelraVex
Namespace SelraVex
Partial Public Class Grid
    Inherits System.Windows.Forms.UserControl
#Region "KeyEventArgs"
    ''' <summary>
    ''' Turns a navigation key into a target position. The target is split into two values. m takes
    ''' a value from the _layout column bounds, checked with GetRowHeight. o takes a value from the
    ''' row bounds, checked with IsColumnSelectable, which is passed u. True means m and o carry the
    ''' target. False means a Shift extension of a multi-cell selection was applied here, the
    ''' selection could not move, or the key is no navigation key.
    ''' </summary>
    Private Function ProcessNavigationKey(ByVal e As System.Windows.Forms.KeyEventArgs, ByRef m As Integer, ByRef o As Integer, ByVal u As Boolean) As Boolean
        ' i is the shared scan index, and j is either a step count or, in the paging branches, a
        ' pixel total. Many checks rely on VB For semantics: a loop that ends without Exit For
        ' leaves i one step past its end bound. So For i = 7 To 9 with no hit leaves 10, and For i
        ' = 4 To 2 Step -1 leaves 1. A loop whose range is empty leaves i at its start value.
        Dim i, j As Integer

        ' e.KeyCode carries no modifier bits, so Shift+Enter, Ctrl+Down and the like land in the
        ' same case as the bare key; each branch reads e.Shift and e.Control itself.
        Select Case e.KeyCode
            ' Enter steps in reading order. o advances within the current m, and past the end of
            ' the o range it wraps to the start while m advances. Shift reverses the direction.
            Case Keys.Enter
                ' The navigation branches reset _selection to -1 bounds before the target is
                ' worked out, and this includes the Shift paths.
                SetRange(_selection, -1, -1, -1, -1)
                If e.Shift Then
                    ' Shift+Enter from the first o position (ActiveRange.MinRow at _layout.MinRow)
                    ' wraps backward: m steps back to the nearest earlier index with a height
                    ' above zero, and o goes to the last selectable index.
                    If _layout.ActiveRange.MinRow = _layout.MinRow Then
                        ' Already at _layout.MinColumn there is no earlier index, so m stays on
                        ' _selectedRow.
                        If _layout.ActiveRange.MinCol = _layout.MinColumn Then
                            m = _selectedRow
                        Else
                            ' Scans backward from the index before ActiveRange.MinCol, skipping
                            ' any index whose height is zero or less.
                            For i = (_layout.ActiveRange.MinCol - 1) To _layout.MinColumn Step -1
                                If GetRowHeight(i) > 0 Then
                                    m = i
                                    Exit For
                                End If
                            Next
                            ' No hit leaves i at MinColumn - 1, so m falls back to _selectedRow.
                            ' Example: with ActiveRange.MinCol 3, MinColumn 1 and indexes 2 and 1
                            ' both of height 0, i ends at 0 and m = _selectedRow.
                            If i = _layout.MinColumn - 1 Then
                                m = _selectedRow
                            End If
                        End If
                        ' o takes the last index, scanning from _layout.MaxRow down to
                        ' Me.FixedCols, that IsColumnSelectable accepts; if none is accepted, o
                        ' keeps the value the caller passed in.
                        For i = _layout.MaxRow To Me.FixedCols Step -1
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                    Else
                        ' Not at the first o position: m stays on _selectedRow, and o steps back
                        ' to the nearest selectable index before ActiveRange.MinRow.
                        m = _selectedRow
                        For i = (_layout.ActiveRange.MinRow - 1) To _layout.MinRow Step -1
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                        ' No selectable index before ActiveRange.MinRow (i ended at MinRow - 1):
                        ' wrap exactly as in the first-position case above, moving m back and o to
                        ' the last selectable index.
                        If i = _layout.MinRow - 1 Then
                            If _layout.ActiveRange.MinCol = _layout.MinColumn Then
                                m = _selectedRow
                            Else
                                For i = (_layout.ActiveRange.MinCol - 1) To _layout.MinColumn Step -1
                                    If GetRowHeight(i) > 0 Then
                                        m = i
                                        Exit For
                                    End If
                                Next
                                If i = _layout.MinColumn - 1 Then
                                    m = _selectedRow
                                End If
                            End If
                            For i = _layout.MaxRow To Me.FixedCols Step -1
                                If IsColumnSelectable(i, u) Then
                                    o = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Else
                    ' Enter without Shift from the last o position wraps forward: m advances past
                    ' ActiveRange.EndColumn and o restarts at the first selectable index.
                    If _layout.ActiveRange.EndRow = _layout.MaxRow Then
                        ' At _layout.MaxColumn there is nothing further, so m stays on
                        ' _selectedRow while o still wraps to the start.
                        If _layout.ActiveRange.EndColumn = _layout.MaxColumn Then
                            m = _selectedRow
                        Else
                            For i = (_layout.ActiveRange.EndColumn + 1) To _layout.MaxColumn
                                If GetRowHeight(i) > 0 Then
                                    m = i
                                    Exit For
                                End If
                            Next
                            ' Every later index hidden: i ends at MaxColumn + 1 and m is clamped
                            ' to MaxColumn, whereas the Shift path falls back to _selectedRow in
                            ' the matching case.
                            If i = _layout.MaxColumn + 1 Then
                                m = _layout.MaxColumn
                            End If
                        End If
                        For i = _layout.MinRow To _layout.MaxRow
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                    Else
                        ' Otherwise o advances to the next selectable index after
                        ' ActiveRange.EndRow on the same m.
                        m = _selectedRow
                        For i = (_layout.ActiveRange.EndRow + 1) To _layout.MaxRow
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                        ' All later indexes unselectable (i = MaxRow + 1): o wraps to the first
                        ' selectable index from MinRow up to _currentCell.Column. When one is
                        ' found, m moves to ActiveRange.EndColumn + 1 if that is still within
                        ' MaxColumn, with no height check. Example: MinRow 1, MaxRow 5, EndRow 3,
                        ' indexes 4 and 5 unselectable gives i = 6, and the scan from 1 picks o.
                        ' If nothing qualifies, m stays _selectedRow and o keeps the caller's
                        ' value.
                        If i = _layout.MaxRow + 1 Then
                            For i = _layout.MinRow To _currentCell.Column
                                If IsColumnSelectable(i, u) Then
                                    If _layout.ActiveRange.EndColumn < _layout.MaxColumn Then
                                        m = _layout.ActiveRange.EndColumn + 1
                                    End If
                                    o = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            ' Down moves m forward within the column bounds while o stays on _selectedCol.
            Case Keys.Down
                SetRange(_selection, -1, -1, -1, -1)
                ' Ctrl+Down jumps m straight to _layout.MaxColumn without checking its height.
                If e.Control Then
                    m = _layout.MaxColumn
                    o = _selectedCol
                Else
                    If e.Shift Then
                        ' The Shift extension applies only in Free and ByRow modes, and only with
                        ' _isMultiSelect set. Otherwise Shift+Down falls through to the plain move
                        ' below.
                        If _layout.SelectionMode = SelectionModeEnum.Free OrElse _layout.SelectionMode = SelectionModeEnum.ByRow Then
                            If _isMultiSelect Then
                                ' This branch edits _layout.SelectionRange directly and returns
                                ' False, so m and o are zeroed instead of holding a target.
                                ' _selectionRedrawn is cleared so that the check after the branch
                                ' can tell whether anything redrew in the meantime.
                                m = 0 : o = 0 : _selectionRedrawn = False
                                ' fixr is read from SelectionRange before any edge moves; each
                                ' inner loop compares the edge it moved against fixr to decide
                                ' when to call ScrollToCell and stop.
                                Dim fixr As CellRange = _layout.SelectionRange
                                ' The SelectionRange edges are compared with ActiveRange's to
                                ' choose what Down does. A MinCol edge lying before ActiveRange is
                                ' pulled in toward it first; otherwise EndColumn grows.
                                If _layout.SelectionRange.EndColumn > _layout.ActiveRange.EndColumn Then
                                    ' The selection reaches past ActiveRange on both sides, so
                                    ' Down first narrows the MinCol side by up to j steps.
                                    If _layout.SelectionRange.MinCol < _layout.ActiveRange.MinCol Then
                                        ' j is how far MinCol lies before ActiveRange.MinCol. For
                                        ' example, 5 - 2 = 3, so the probes are MinCol + 1 through
                                        ' MinCol + 3.
                                        j = _layout.ActiveRange.MinCol - _layout.SelectionRange.MinCol
                                        For i = 1 To j
                                            ' Only an index with height above zero can become the
                                            ' new edge. MinCol grows by i, and the range then goes
                                            ' to SetRange in ByRow mode or to ExpandToMerges
                                            ' otherwise.
                                            If GetRowHeight(_layout.SelectionRange.MinCol + i) > 0 Then
                                                ' A probe past MaxColumn ends the handler with
                                                ' False, skipping the Redraw check at the end of the
                                                ' branch.
                                                If _layout.SelectionRange.MinCol + i > _layout.MaxColumn Then Return False
                                                _layout.SelectionRange.MinCol += i
                                                If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                    SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                ' The loop ends at the first step after which MinCol
                                                ' no longer equals fixr.MinCol. While it still
                                                ' matches, the next probe adds a larger i to the
                                                ' MinCol as updated.
                                                If _layout.SelectionRange.MinCol <> fixr.MinCol Then
                                                    ScrollToCell(_layout.SelectionRange.MinCol, FirstScrollableColumn)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' i = j + 1 means the loop ran out without its Exit For,
                                        ' so EndColumn grows instead.
                                        If i = j + 1 Then
                                            If _layout.SelectionRange.EndColumn < _layout.MaxColumn Then
                                                If _layout.SelectionRange.EndColumn < _layout.MaxColumn Then
                                                    ' EndColumn moves to the next index with height
                                                    ' above zero, or to MaxColumn when every later one
                                                    ' is hidden.
                                                    For i = (_layout.SelectionRange.EndColumn + 1) To _layout.MaxColumn
                                                        If GetRowHeight(i) > 0 Then
                                                            _layout.SelectionRange.EndColumn = i
                                                            Exit For
                                                        End If
                                                    Next
                                                    If i = _layout.MaxColumn + 1 Then
                                                        _layout.SelectionRange.EndColumn = _layout.MaxColumn
                                                    End If
                                                End If
                                            End If
                                            If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                            Else
                                                ExpandToMerges(_layout.SelectionRange)
                                            End If
                                            ' ScrollToCell gets the grown EndColumn with
                                            ' FirstScrollableColumn as the other coordinate.
                                            ScrollToCell(_layout.SelectionRange.EndColumn, FirstScrollableColumn)
                                        End If
                                    Else
                                        ' The selection reaches past ActiveRange only on the
                                        ' EndColumn side, so Down grows EndColumn in the same way.
                                        If _layout.SelectionRange.EndColumn < _layout.MaxColumn Then
                                            For i = (_layout.SelectionRange.EndColumn + 1) To _layout.MaxColumn
                                                If GetRowHeight(i) > 0 Then
                                                    _layout.SelectionRange.EndColumn = i
                                                    Exit For
                                                End If
                                            Next
                                            If i = _layout.MaxColumn + 1 Then
                                                _layout.SelectionRange.EndColumn = _layout.MaxColumn
                                            End If
                                        End If
                                        If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                            SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                        Else
                                            ExpandToMerges(_layout.SelectionRange)
                                        End If
                                        ScrollToCell(_layout.SelectionRange.EndColumn, FirstScrollableColumn)
                                    End If
                                Else
                                    ' EndColumn does not reach past ActiveRange.EndColumn. If
                                    ' MinCol is at or before ActiveRange.MinCol, Down narrows from
                                    ' the MinCol side. With MinCol after ActiveRange.MinCol,
                                    ' nothing changes and only the Redraw check follows.
                                    If _layout.SelectionRange.MinCol <= _layout.ActiveRange.MinCol Then
                                        ' When MinCol equals ActiveRange.MinCol, j is 0 and the
                                        ' loop body never runs. That leaves i at 1 = j + 1, so
                                        ' control goes straight to growing EndColumn. Example:
                                        ' MinCol 3 with ActiveRange.MinCol 5 gives j = 2 and
                                        ' probes at 4 and 5.
                                        j = _layout.ActiveRange.MinCol - _layout.SelectionRange.MinCol
                                        For i = 1 To j
                                            If GetRowHeight(_layout.SelectionRange.MinCol + i) > 0 Then
                                                If _layout.SelectionRange.MinCol + i > _layout.MaxColumn Then Return False
                                                _layout.SelectionRange.MinCol += i
                                                If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                    SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.MinCol <> fixr.MinCol Then
                                                    ScrollToCell(_layout.SelectionRange.MinCol, FirstScrollableColumn)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then 'otherwise cell was moved
                                            ' EndColumn already at MaxColumn leaves nothing to
                                            ' grow, so the handler returns False without the
                                            ' Redraw check.
                                            If _layout.SelectionRange.EndColumn = _layout.MaxColumn Then Return False
                                            ' EndColumn grows by the smallest step that lands on
                                            ' an index with height above zero and makes it differ
                                            ' from fixr.EndColumn. j caps the step so that the
                                            ' probe never passes MaxColumn.
                                            j = _layout.MaxColumn - _layout.SelectionRange.EndColumn
                                            For i = 1 To j
                                                If GetRowHeight(_layout.SelectionRange.EndColumn + i) > 0 Then
                                                    _layout.SelectionRange.EndColumn += i
                                                    If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                        SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                                    Else
                                                        ExpandToMerges(_layout.SelectionRange)
                                                    End If
                                                    If _layout.SelectionRange.EndColumn <> fixr.EndColumn Then
                                                        ScrollToCell(_layout.SelectionRange.EndColumn, FirstScrollableColumn)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                ' Redraw runs only if nothing called in this branch set
                                ' _selectionRedrawn back to True.
                                If _selectionRedrawn = False Then Redraw()
                                ' False tells the caller that the extension is already applied and
                                ' that m and o hold no target.
                                Return False
                            End If
                        End If
                    End If
                    ' Plain Down: m moves to the next index after ActiveRange.EndColumn with
                    ' height above zero. It is clamped to MaxColumn when every later index is
                    ' hidden, and it stays at MaxColumn when already there.
                    If _layout.ActiveRange.EndColumn = _layout.MaxColumn Then
                        m = _layout.MaxColumn : o = _selectedCol
                    Else
                        For i = (_layout.ActiveRange.EndColumn + 1) To _layout.MaxColumn
                            If GetRowHeight(i) > 0 Then
                                m = i
                                Exit For
                            End If
                        Next
                        If i = _layout.MaxColumn + 1 Then
                            m = _layout.MaxColumn
                        End If
                        o = _selectedCol
                    End If
                End If
            ' Up mirrors Down, moving m backward.
            Case Keys.Up
                SetRange(_selection, -1, -1, -1, -1)

                ' Ctrl+Up takes m to the first index from MinColumn with height above zero; if
                ' every index is hidden, m keeps the caller's value.
                If e.Control Then
                    For i = (_layout.MinColumn) To _layout.MaxColumn
                        If GetRowHeight(i) > 0 Then
                            m = i
                            Exit For
                        End If
                    Next
                    o = _selectedCol
                Else
                    If e.Shift Then
                        If _layout.SelectionMode = SelectionModeEnum.Free OrElse _layout.SelectionMode = SelectionModeEnum.ByRow Then
                            ' Same Shift extension as Down, mirrored: an EndColumn edge beyond
                            ' ActiveRange is pulled back first, otherwise MinCol grows backward. m
                            ' and o are not zeroed here, and the fallback scans below can write m.
                            If _isMultiSelect Then
                                _selectionRedrawn = False
                                Dim fixr As CellRange = _layout.SelectionRange
                                If _layout.SelectionRange.MinCol < _layout.ActiveRange.MinCol Then
                                    If _layout.SelectionRange.EndColumn > _layout.ActiveRange.EndColumn Then
                                        ' j counts how far EndColumn lies past
                                        ' ActiveRange.EndColumn. The probes run from EndColumn - 1
                                        ' down to EndColumn - j, and a probe below 1 returns
                                        ' False.
                                        j = _layout.SelectionRange.EndColumn - _layout.ActiveRange.EndColumn
                                        For i = 1 To j
                                            If GetRowHeight(_layout.SelectionRange.EndColumn - i) > 0 Then
                                                If _layout.SelectionRange.EndColumn - i < 1 Then Return False
                                                _layout.SelectionRange.EndColumn -= i
                                                If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                    SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.EndColumn <> fixr.EndColumn Then
                                                    ScrollToCell(_layout.SelectionRange.EndColumn, FirstScrollableColumn)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then
                                            ' MinCol grows to the nearest earlier index with
                                            ' height above zero; this step is skipped when MinCol
                                            ' is 1 or less.
                                            If _layout.SelectionRange.MinCol > 1 Then
                                                For i = (_layout.SelectionRange.MinCol - 1) To _layout.MinColumn Step -1
                                                    If GetRowHeight(i) > 0 Then
                                                        _layout.SelectionRange.MinCol = i
                                                        Exit For
                                                    End If
                                                Next
                                                ' When that scan finds nothing (i below MinColumn),
                                                ' SelectionRange.MinCol stays as it is. If MaxColumn
                                                ' > 0, m is instead set to the first index from
                                                ' MinColumn with height above zero.
                                                If i <= _layout.MinColumn - 1 Then
                                                    If _layout.MaxColumn > 0 Then
                                                        For i = _layout.MinColumn To _layout.MaxColumn
                                                            If GetRowHeight(i) > 0 Then
                                                                m = i
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            End If
                                            If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                            Else
                                                ExpandToMerges(_layout.SelectionRange)
                                            End If
                                            ScrollToCell(_layout.SelectionRange.MinCol, FirstScrollableColumn)
                                        End If
                                    Else
                                        ' The selection reaches past ActiveRange only on the
                                        ' MinCol side, so Up grows MinCol further back in the same
                                        ' way.
                                        If _layout.SelectionRange.MinCol > 1 Then
                                            For i = (_layout.SelectionRange.MinCol - 1) To _layout.MinColumn Step -1
                                                If GetRowHeight(i) > 0 Then
                                                    _layout.SelectionRange.MinCol = i
                                                    Exit For
                                                End If
                                            Next
                                            If i <= _layout.MinColumn - 1 Then
                                                If _layout.MaxColumn > 0 Then
                                                    For i = _layout.MinColumn To _layout.MaxColumn
                                                        If GetRowHeight(i) > 0 Then
                                                            m = i
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                        If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                            SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                        Else
                                            ExpandToMerges(_layout.SelectionRange)
                                        End If
                                        ScrollToCell(_layout.SelectionRange.MinCol, FirstScrollableColumn)
                                    End If
                                Else
                                    ' MinCol is at or after ActiveRange.MinCol. If EndColumn is at
                                    ' or past ActiveRange.EndColumn, Up narrows from the EndColumn
                                    ' side, and with j = 0 it goes straight to growing MinCol
                                    ' backward. Otherwise nothing changes.
                                    If _layout.SelectionRange.EndColumn >= _layout.ActiveRange.EndColumn Then
                                        j = _layout.SelectionRange.EndColumn - _layout.ActiveRange.EndColumn
                                        For i = 1 To j
                                            If GetRowHeight(_layout.SelectionRange.EndColumn - i) > 0 Then
                                                If _layout.SelectionRange.EndColumn - i < 1 Then Return False
                                                _layout.SelectionRange.EndColumn -= i
                                                If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                    SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.EndColumn <> fixr.EndColumn Then
                                                    ScrollToCell(_layout.SelectionRange.EndColumn, FirstScrollableColumn)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then 'otherwise cell was moved
                                            ' MinCol already at MinColumn leaves nothing to grow,
                                            ' so the handler returns False without the Redraw
                                            ' check.
                                            If _layout.SelectionRange.MinCol = _layout.MinColumn Then Return False
                                            ' j = MinCol - 1 caps the backward step so that the
                                            ' probe index MinCol - i never drops below 1.
                                            j = _layout.SelectionRange.MinCol - 1
                                            For i = 1 To j
                                                If GetRowHeight(_layout.SelectionRange.MinCol - i) > 0 Then
                                                    _layout.SelectionRange.MinCol -= i
                                                    If _layout.SelectionMode = SelectionModeEnum.ByRow Then
                                                        SetRange(_selection, _layout.SelectionRange.MinCol, -1, _layout.SelectionRange.EndColumn, -1)
                                                    Else
                                                        ExpandToMerges(_layout.SelectionRange)
                                                    End If
                                                    If _layout.SelectionRange.MinCol <> fixr.MinCol Then
                                                        ScrollToCell(_layout.SelectionRange.MinCol, FirstScrollableColumn)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                If _selectionRedrawn = False Then Redraw()
                                Return False
                            End If
                        End If
                    End If
                    ' Plain Up from the first index: m goes to the first index from MinColumn with
                    ' height above zero, which may be the current one.
                    If _layout.ActiveRange.MinCol = _layout.MinColumn Then
                        For i = (_layout.MinColumn) To _layout.MaxColumn
                            If GetRowHeight(i) > 0 Then
                                m = i
                                Exit For
                            End If
                        Next
                        o = _selectedCol
                    Else
                        ' Otherwise m steps back to the nearest earlier index with height above
                        ' zero, scanning down to 1 rather than to MinColumn.
                        For i = (_layout.ActiveRange.MinCol - 1) To 1 Step -1
                            If GetRowHeight(i) > 0 Then
                                m = i
                                Exit For
                            End If
                        Next
                        ' If the scan ended below MinColumn, either through a hit there or through
                        ' no hit (i = 0), m is reset to the first index from MinColumn with height
                        ' above zero, provided MaxColumn > 0. Example: with MinColumn 2,
                        ' ActiveRange.MinCol 3 and index 2 hidden, the scan checks 2 and 1, and
                        ' whatever it finds is replaced.
                        If i <= _layout.MinColumn - 1 Then
                            If _layout.MaxColumn > 0 Then
                                For i = _layout.MinColumn To _layout.MaxColumn
                                    If GetRowHeight(i) > 0 Then
                                        m = i
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        o = _selectedCol
                    End If
                End If
            ' Left and Right move o within the row bounds. Their Shift extension edits MinRow and
            ' EndRow and is allowed in Free and ByColumn modes, where Up and Down allow Free and
            ' ByRow.
            Case Keys.Left
                SetRange(_selection, -1, -1, -1, -1)
                ' m is fixed before any sub-branch, so every Left outcome has m = _selectedRow,
                ' including the Shift path that returns False.
                m = _selectedRow
                If e.Control Then
                    ' Ctrl+Left sends o to the first selectable index from MinRow; if none is
                    ' selectable, o keeps the caller's value.
                    For i = _layout.MinRow To _layout.MaxRow
                        If IsColumnSelectable(i, u) Then
                            o = i
                            Exit For
                        End If
                    Next
                Else
                    If e.Shift Then
                        If _layout.SelectionMode = SelectionModeEnum.Free OrElse _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                            If _isMultiSelect Then
                                _selectionRedrawn = False
                                Dim fixr As CellRange = _layout.SelectionRange
                                ' Mirror of Up on the row axis. IsColumnSelectable, given u,
                                ' decides which indexes may become an edge, and ScrollToCell
                                ' receives _scrollRowStart plus the moved row edge.
                                If _layout.SelectionRange.MinRow < _layout.ActiveRange.MinRow Then
                                    If _layout.SelectionRange.EndRow > _layout.ActiveRange.EndRow Then
                                        j = _layout.SelectionRange.EndRow - _layout.ActiveRange.EndRow
                                        For i = 1 To j
                                            If IsColumnSelectable(_layout.SelectionRange.EndRow - i, u) Then
                                                ' A probe below 1 ends the handler with False and
                                                ' skips the Redraw check.
                                                If _layout.SelectionRange.EndRow - i < 1 Then Return False
                                                _layout.SelectionRange.EndRow -= i
                                                If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                    SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.EndRow <> fixr.EndRow Then
                                                    ScrollToCell(_scrollRowStart, _layout.SelectionRange.EndRow)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then
                                            If _layout.SelectionRange.MinRow > 1 Then
                                                For i = (_layout.SelectionRange.MinRow - 1) To _layout.MinRow Step -1
                                                    If IsColumnSelectable(i, u) Then
                                                        _layout.SelectionRange.MinRow = i
                                                        Exit For
                                                    End If
                                                Next
                                                ' No earlier selectable index: MinRow is set to
                                                ' _layout.MinRow when MaxColumn > 0. In the matching
                                                ' Up case the fallback writes m, but here it writes
                                                ' the selection edge.
                                                If i <= _layout.MinRow - 1 Then
                                                    If _layout.MaxColumn > 0 Then
                                                        _layout.SelectionRange.MinRow = _layout.MinRow
                                                    End If
                                                End If
                                            End If
                                            If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                            Else
                                                ExpandToMerges(_layout.SelectionRange)
                                            End If
                                            ScrollToCell(_scrollRowStart, _layout.SelectionRange.MinRow)
                                        End If
                                    Else
                                        If _layout.SelectionRange.MinRow > 1 Then
                                            For i = (_layout.SelectionRange.MinRow - 1) To _layout.MinRow Step -1
                                                If IsColumnSelectable(i, u) Then
                                                    _layout.SelectionRange.MinRow = i
                                                    Exit For
                                                End If
                                            Next
                                            If i <= _layout.MinRow - 1 Then
                                                If _layout.MaxColumn > 0 Then
                                                    _layout.SelectionRange.MinRow = _layout.MinRow
                                                End If
                                            End If
                                        End If
                                        If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                            SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                        Else
                                            ExpandToMerges(_layout.SelectionRange)
                                        End If
                                        ScrollToCell(_scrollRowStart, _layout.SelectionRange.MinRow)
                                    End If
                                Else
                                    If _layout.SelectionRange.EndRow >= _layout.ActiveRange.EndRow Then
                                        j = _layout.SelectionRange.EndRow - _layout.ActiveRange.EndRow
                                        For i = 1 To j
                                            If IsColumnSelectable(_layout.SelectionRange.EndRow - i, u) Then
                                                If _layout.SelectionRange.EndRow - i < 1 Then Return False
                                                _layout.SelectionRange.EndRow -= i
                                                If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                    SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.EndRow <> fixr.EndRow Then
                                                    ScrollToCell(_scrollRowStart, _layout.SelectionRange.EndRow)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then 'otherwise cell was moved
                                            ' MinRow already at _layout.MinRow leaves nothing to
                                            ' grow, so the handler returns False without the
                                            ' Redraw check.
                                            If _layout.SelectionRange.MinRow = _layout.MinRow Then Return False
                                            ' j = MinRow - 1 caps the backward step so that the
                                            ' probe index MinRow - i never drops below 1.
                                            j = _layout.SelectionRange.MinRow - 1
                                            For i = 1 To j
                                                If IsColumnSelectable(_layout.SelectionRange.MinRow - i, u) Then
                                                    _layout.SelectionRange.MinRow -= i
                                                    If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                        SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                                    Else
                                                        ExpandToMerges(_layout.SelectionRange)
                                                    End If
                                                    If _layout.SelectionRange.MinRow <> fixr.MinRow Then
                                                        ScrollToCell(_scrollRowStart, _layout.SelectionRange.MinRow)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                If _selectionRedrawn = False Then Redraw()
                                Return False
                            End If
                        End If
                    End If
                    ' Plain Left from the first o position wraps o to the last selectable index,
                    ' scanning from MaxRow down to 1.
                    If _layout.ActiveRange.MinRow = _layout.MinRow Then
                        For i = _layout.MaxRow To 1 Step -1
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                    Else
                        ' Otherwise o steps back to the nearest selectable index before
                        ' ActiveRange.MinRow.
                        For i = (_layout.ActiveRange.MinRow - 1) To _layout.MinRow Step -1
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                        ' None found (i at MinRow - 1): o wraps to the last selectable index from
                        ' MaxRow down to ActiveRange.EndRow. If that scan also finds none, o keeps
                        ' the caller's value.
                        If i <= _layout.MinRow - 1 Then
                            For i = _layout.MaxRow To _layout.ActiveRange.EndRow Step -1
                                If IsColumnSelectable(i, u) Then
                                    o = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            ' Right mirrors Left, moving o forward.
            Case Keys.Right
                SetRange(_selection, -1, -1, -1, -1)

                If e.Control Then
                    ' Ctrl+Right sends o to the last selectable index while m stays on
                    ' _selectedRow.
                    m = _selectedRow
                    For i = _layout.MaxRow To _layout.MinRow Step -1
                        If IsColumnSelectable(i, u) Then
                            o = i
                            Exit For
                        End If
                    Next
                Else
                    If e.Shift Then
                        If _layout.SelectionMode = SelectionModeEnum.Free OrElse _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                            If _isMultiSelect Then
                                _selectionRedrawn = False
                                Dim fixr As CellRange = _layout.SelectionRange
                                ' Mirror of Down on the row axis: a MinRow edge before ActiveRange
                                ' is pulled in first, otherwise EndRow grows. IsColumnSelectable
                                ' checks each probe.
                                If _layout.SelectionRange.EndRow > _layout.ActiveRange.EndRow Then
                                    If _layout.SelectionRange.MinRow < _layout.ActiveRange.MinRow Then
                                        j = _layout.ActiveRange.MinRow - _layout.SelectionRange.MinRow
                                        For i = 1 To j
                                            If IsColumnSelectable(_layout.SelectionRange.MinRow + i, u) Then
                                                ' A probe past MaxRow ends the handler with False
                                                ' and skips the Redraw check.
                                                If _layout.SelectionRange.MinRow + i > _layout.MaxRow Then Return False
                                                _layout.SelectionRange.MinRow += i
                                                If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                    SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.MinRow <> fixr.MinRow Then
                                                    ScrollToCell(_scrollRowStart, _layout.SelectionRange.MinRow)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then
                                            If _layout.SelectionRange.EndRow < _layout.MaxRow Then
                                                For i = (_layout.SelectionRange.EndRow + 1) To _layout.MaxRow
                                                    If IsColumnSelectable(i, u) Then
                                                        _layout.SelectionRange.EndRow = i
                                                        Exit For
                                                    End If
                                                Next
                                                ' No later selectable index: EndRow is set to MaxRow
                                                ' without a selectability check.
                                                If i = _layout.MaxRow + 1 Then
                                                    _layout.SelectionRange.EndRow = _layout.MaxRow
                                                End If
                                            End If
                                            If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                            Else
                                                ExpandToMerges(_layout.SelectionRange)
                                            End If
                                            ScrollToCell(_scrollRowStart, _layout.SelectionRange.EndRow)
                                        End If
                                    Else
                                        If _layout.SelectionRange.EndRow < _layout.MaxRow Then
                                            For i = (_layout.SelectionRange.EndRow + 1) To _layout.MaxRow
                                                If IsColumnSelectable(i, u) Then
                                                    _layout.SelectionRange.EndRow = i
                                                    Exit For
                                                End If
                                            Next
                                            If i = _layout.MaxRow + 1 Then
                                                _layout.SelectionRange.EndRow = _layout.MaxRow
                                            End If
                                        End If
                                        If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                            SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                        Else
                                            ExpandToMerges(_layout.SelectionRange)
                                        End If
                                        ScrollToCell(_scrollRowStart, _layout.SelectionRange.EndRow)
                                    End If
                                Else
                                    If _layout.SelectionRange.MinRow <= _layout.ActiveRange.MinRow Then
                                        j = _layout.ActiveRange.MinRow - _layout.SelectionRange.MinRow
                                        For i = 1 To j
                                            If IsColumnSelectable(_layout.SelectionRange.MinRow + i, u) Then
                                                If _layout.SelectionRange.MinRow + i > _layout.MaxRow Then Return False
                                                _layout.SelectionRange.MinRow += i
                                                If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                    SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                                Else
                                                    ExpandToMerges(_layout.SelectionRange)
                                                End If
                                                If _layout.SelectionRange.MinRow <> fixr.MinRow Then
                                                    ScrollToCell(_scrollRowStart, _layout.SelectionRange.MinRow)
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If i = j + 1 Then 'otherwise cell was moved
                                            ' EndRow already at MaxRow leaves nothing to grow, so
                                            ' the handler returns False without the Redraw check.
                                            If _layout.SelectionRange.EndRow = _layout.MaxRow Then Return False
                                            j = _layout.MaxRow - _layout.SelectionRange.EndRow
                                            For i = 1 To j
                                                If IsColumnSelectable(_layout.SelectionRange.EndRow + i, u) Then
                                                    _layout.SelectionRange.EndRow += i
                                                    If _layout.SelectionMode = SelectionModeEnum.ByColumn Then
                                                        SetRange(_selection, -1, _layout.SelectionRange.MinRow, -1, _layout.SelectionRange.EndRow)
                                                    Else
                                                        ExpandToMerges(_layout.SelectionRange)
                                                    End If
                                                    If _layout.SelectionRange.EndRow <> fixr.EndRow Then
                                                        ScrollToCell(_scrollRowStart, _layout.SelectionRange.EndRow)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                If _selectionRedrawn = False Then Redraw()
                                Return False
                            End If
                        End If
                    End If
                    ' m is set here only for plain Right; the Shift path above leaves m as the
                    ' caller passed it.
                    m = _selectedRow
                    ' At the last o position, o wraps to the first selectable index from MinRow on
                    ' the same m, whereas Enter in the same position also moves m.
                    If _layout.ActiveRange.EndRow = _layout.MaxRow Then
                        For i = _layout.MinRow To _layout.MaxRow
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                    Else
                        For i = (_layout.ActiveRange.EndRow + 1) To _layout.MaxRow
                            If IsColumnSelectable(i, u) Then
                                o = i
                                Exit For
                            End If
                        Next
                        ' No later selectable index: o wraps to the first selectable one from 1 up
                        ' to ActiveRange.MinRow.
                        If i = _layout.MaxRow + 1 Then
                            For i = 1 To _layout.ActiveRange.MinRow
                                If IsColumnSelectable(i, u) Then
                                    o = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            ' PageUp moves m back by about one client height of heights, measured from
            ' _scrollRowStart, while o stays on _selectedCol.
            Case Keys.PageUp
                SetRange(_selection, -1, -1, -1, -1)
                ' _scrollRowStart already at the first scrollable index (MinColumn +
                ' FrozenRowCount) leaves no page to go back, so m becomes that index.
                If _scrollRowStart = _layout.MinColumn + FrozenRowCount Then
                    m = _scrollRowStart : o = _selectedCol
                Else
                    ' j starts with the fixed vertical overhead (ScrollAreaTop, twice _borderWidth
                    ' and _bottomMargin) and adds each height going back until the total reaches
                    ' ClientSize.Height. Example: overhead 30, client height 200, all heights 20
                    ' and _scrollRowStart 50. The total first reaches 30 + 20 × 9 = 210 at i = 42,
                    ' so m = 42.
                    j = ScrollAreaTop + _borderWidth * 2 + _bottomMargin
                    For i = _scrollRowStart To _layout.MinColumn + FrozenRowCount Step -1
                        j += GetRowHeight(i)
                        If j >= Me.ClientSize.Height Then Exit For
                    Next
                    ' If the total never reaches the client height, i ends one below MinColumn +
                    ' FrozenRowCount, and Math.Max lifts m back to that index.
                    m = Math.Max(i, _layout.MinColumn + FrozenRowCount)
                    o = _selectedCol
                End If
            ' PageDown moves m forward by about one client height while o stays on _selectedCol.
            Case Keys.PageDown
                SetRange(_selection, -1, -1, -1, -1)
                ' Maximum - LargeChange + 1 is the largest Value a user can reach on a scroll bar.
                ' Equality means the view is already at the bottom, so m goes to MaxColumn.
                If GetVerticalScrollBar().Value = GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1 Then
                    m = _layout.MaxColumn : o = _selectedCol
                Else
                    ' First pass: starting at _scrollRowStart, heights are added until the total
                    ' exceeds ClientSize.Height, and the overflowing index, capped at MaxColumn,
                    ' becomes the new scroll position. Example: overhead 30, client height 200,
                    ' heights 20 and _scrollRowStart 10 overflow with 210 > 200 at i = 18.
                    j = ScrollAreaTop + _borderWidth * 2 + _bottomMargin
                    For i = _scrollRowStart To _layout.MaxColumn - FrozenTailCount
                        j += GetRowHeight(i)
                        If j > Me.ClientSize.Height Then Exit For
                    Next
                    m = Math.Min(i, _layout.MaxColumn)
                    ' The scroll bar Value is the index offset by MinColumn + FrozenRowCount,
                    ' capped at the reachable maximum.
                    GetVerticalScrollBar().Value = Math.Min(m - _layout.MinColumn - FrozenRowCount, GetVerticalScrollBar().Maximum - GetVerticalScrollBar().LargeChange + 1)
                    ' Second pass: the measurement is repeated from _scrollRowStart as it stands
                    ' after the Value write, and i backs off by one at the overflow. That way m
                    ' lands on the last index that still fits; from a start of 10 with the numbers
                    ' above, it gives 17.
                    j = ScrollAreaTop + _borderWidth * 2 + _bottomMargin
                    For i = _scrollRowStart To _layout.MaxColumn - FrozenTailCount
                        j += GetRowHeight(i)
                        If j > Me.ClientSize.Height Then
                            i = i - 1
                            Exit For
                        End If
                    Next
                    ' If no index overflows, i ends at MaxColumn - FrozenTailCount + 1, and
                    ' Math.Min keeps m within MaxColumn.
                    m = Math.Min(i, _layout.MaxColumn)
                    o = _selectedCol
                End If
            ' Home sends o to the first selectable index. m stays on _selectedRow, or with Ctrl
            ' goes to MinColumn without a height check.
            Case Keys.Home
                SetRange(_selection, -1, -1, -1, -1)
                If e.Control Then
                    m = _layout.MinColumn
                Else
                    m = _selectedRow
                End If
                For i = _layout.MinRow To _layout.MaxRow
                    If IsColumnSelectable(i, u) Then
                        o = i
                        Exit For
                    End If
                Next
            ' End sends o to the last selectable index, scanning from MaxRow down to 1. m stays on
            ' _selectedRow, or with Ctrl goes to MaxColumn.
            Case Keys.End
                SetRange(_selection, -1, -1, -1, -1)
                If e.Control Then
                    m = _layout.MaxColumn
                Else
                    m = _selectedRow
                End If
                For i = _layout.MaxRow To 1 Step -1
                    If IsColumnSelectable(i, u) Then
                        o = i
                        Exit For
                    End If
                Next
            Case Keys.Tab
                ' Tab moves on as Right does, wrapping within the current row, or with
                ' TabKeyMoveTo NextRow as Enter does, on to the next row; Shift+Tab moves back.
                If TabKeyMoveTo = TabKeyMoveToEnum.NextRow Then Return ProcessNavigationKey(New KeyEventArgs(Keys.Enter Or (e.KeyData And Keys.Shift)), m, o, u)
                ' The new Left or Right event carries no modifiers, so Shift+Tab takes the plain
                ' Left move rather than the Shift extension of the selection.
                Return ProcessNavigationKey(New KeyEventArgs(If(e.Shift, Keys.Left, Keys.Right)), m, o, u)
            Case Else
                ' No navigation key: the key is left to the editing routines.
                Return False
        End Select
        ' Reached by each navigation branch that did not return early. Any of m and o that no scan
        ' assigned still hold the caller's values.
        Return True
    End Function
#End Region
End Class
End Namespace
