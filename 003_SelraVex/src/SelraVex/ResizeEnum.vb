' Resize codes where Both, 3, equals Rows 1 plus Columns 2.
Namespace SelraVex
  Public Enum ResizeEnum As Short
    None = 0
    Rows = 1
    Columns = 2
    Both = 3
  End Enum
End Namespace
