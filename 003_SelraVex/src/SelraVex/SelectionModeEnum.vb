' Gives four Short selection mode codes, with Free as zero.
Namespace SelraVex
  Public Enum SelectionModeEnum As Short
    Free = 0
    ByRow = 1
    ByColumn = 2
    ByCell = 3
  End Enum
End Namespace
