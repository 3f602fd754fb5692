' Gives two Short codes for the indicator's look, Flat or Light3D.
Namespace SelraVex
  Public Enum SortIndicatorStyleEnum As Short
    Flat = 0
    Light3D = 1
  End Enum
End Namespace
