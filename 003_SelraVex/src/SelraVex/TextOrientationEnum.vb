' Gives two Short codes for horizontal or vertical text, with horizontal as zero.
Namespace SelraVex
  Public Enum TextOrientationEnum As Short
    Horizontal = 0
    Vertical = 1
  End Enum
End Namespace
