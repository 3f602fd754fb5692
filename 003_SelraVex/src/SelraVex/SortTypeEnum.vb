' Sets how values compare when sorting, and Date is bracketed because it is a reserved word.
Namespace SelraVex
  Public Enum SortTypeEnum As Short
    Text = 0
    [Date] = 1
    Numeric = 2
  End Enum
End Namespace
