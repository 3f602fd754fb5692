' Bit flags that combine with Or: Outside is 1+2+4+8=&HF, and Inside is &H40+&H80=&HC0.
Namespace SelraVex
  Public Enum EdgeEnum As Short
    Left = &H1S
    Right = &H2S
    Top = &H4S
    Bottom = &H8S
    Outside = &HFS
    DiagonalUp = &H10S
    DiagonalDown = &H20S
    InsideVertical = &H40S
    InsideHorizontal = &H80S
    Inside = &HC0S
  End Enum
End Namespace
