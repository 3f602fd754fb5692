' Gives three Short appearance codes for fixed rows and columns, with Flat as zero.
Namespace SelraVex
  Public Enum FixedRowColStyleEnum As Short
    Flat = 0
    Light3D = 1
    VisualStyles = 2
  End Enum
End Namespace
