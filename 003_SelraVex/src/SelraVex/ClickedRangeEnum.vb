' Codes the area a click falls in, with None as zero.
Namespace SelraVex
  Public Enum ClickedRangeEnum As Short
    None = 0
    Handler = 1
    FixedRow = 2
    FixedCol = 3
    Client = 4
    ResizeColumn = 5
    ResizeRow = 6
    ReorderColumn = 7
  End Enum
End Namespace
