' Codes the scope of a selection, from one client cell up to the entire grid.
Namespace SelraVex
  Public Enum SelectedObjectEnum As Short
    ClientCell = 0
    EntireRow = 1
    EntireColumn = 2
    EntireGrid = 3
  End Enum
End Namespace
