' Gives two Short codes that choose normal drawing or owner drawing.
Namespace SelraVex
  Public Enum DrawModeEnum As Short
    Normal = 0
    OwnerDraw = 1
  End Enum
End Namespace
