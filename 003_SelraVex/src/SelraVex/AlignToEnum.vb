' Gives two Short codes for aligning to the margin or the grid.
Namespace SelraVex
  Public Enum AlignToEnum As Short
    Margin = 0
    Grid = 1
  End Enum
End Namespace
