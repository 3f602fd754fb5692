' Sort indicator states, where Ascending is 1 and Descending is 2, unlike in SortEnum.
Namespace SelraVex
  Public Enum SortIndicatorEnum As Short
    None = 0
    Ascending = 1
    Descending = 2
    Disabled = 3
  End Enum
End Namespace
