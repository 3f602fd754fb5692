' Gives two Short codes for moving on to the next column or row.
Namespace SelraVex
  Public Enum MoveToEnum As Short
    NextCol = 0
    NextRow = 1
  End Enum
End Namespace
