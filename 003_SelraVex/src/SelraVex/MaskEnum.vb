' Input mask codes where DefaultMask is zero and None is one, not zero.
Namespace SelraVex
  Public Enum MaskEnum As Short
    DefaultMask = 0
    None = 1
    Digital = 2
    Letter = 3
    Upper = 4
    Lower = 5
    Numeric = 6
  End Enum
End Namespace
