' Scroll bar codes where Both, 3, equals Horizontal 1 plus Vertical 2.
Namespace SelraVex
  Public Enum ScrollBarsEnum As Short
    None = 0
    Horizontal = 1
    Vertical = 2
    Both = 3
  End Enum
End Namespace
