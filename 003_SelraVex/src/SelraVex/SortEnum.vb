' Gives two Short codes for sort direction, with Ascending as zero.
Namespace SelraVex
  Public Enum SortEnum As Short
    Ascending = 0
    Descending = 1
  End Enum
End Namespace
