' Gives four Short border style codes, where zero means no border.
Namespace SelraVex
  Public Enum BorderStyleEnum As Short
    None = 0
    FixedSingle = 1
    Fixed3D = 2
    Light3D = 3
  End Enum
End Namespace
