Namespace SelraVex
  ''' <summary>
  ''' Zero default is Solid, then Dot; None draws no focus rectangle on read-only cells.
  ''' </summary>
  Public Enum FocusRectEnum As Short
    Solid = 0
    Dot = 1
    None = 2
  End Enum
End Namespace
