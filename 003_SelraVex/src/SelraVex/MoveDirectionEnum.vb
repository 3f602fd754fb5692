' Codes four directions of movement, with None as zero.
Namespace SelraVex
  Public Enum MoveDirectionEnum As Short
    None = 0
    Left = 1
    Right = 2
    Top = 3
    Bottom = 4
  End Enum
End Namespace
