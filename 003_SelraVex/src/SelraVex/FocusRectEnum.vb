Namespace SelraVex
  ''' <summary>
  ''' Zero default is Solid; Dot is the only other value, 1.
  ''' </summary>
  Public Enum FocusRectEnum As Short
    Solid = 0
    Dot = 1
  End Enum
End Namespace
