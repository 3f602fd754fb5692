' Gives four Short line style codes, where zero means no line.
Namespace SelraVex
  Public Enum LineStyleEnum As Short
    None = 0
    Thin = 1
    Thick = 2
    Dot = 3
  End Enum
End Namespace
