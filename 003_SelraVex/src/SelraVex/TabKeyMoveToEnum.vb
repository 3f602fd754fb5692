' Gives two Short codes for where the Tab key moves, the current row or the next row.
Namespace SelraVex
  Public Enum TabKeyMoveToEnum As Short
    CurrentRow = 0
    NextRow = 1
  End Enum
End Namespace
