' Gives two Short codes that choose linear or binary search, with linear as zero.
Namespace SelraVex
  Public Enum SearchModeEnum As Short
    LinearSearch = 0
    BinarySearch = 1
  End Enum
End Namespace
