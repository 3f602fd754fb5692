Namespace SelraVex
  ''' <summary>
  ''' Look of the grid's scroll bars: flat, or drawn in the XP visual style.
  ''' </summary>
  Public Enum ScrollBarStyleEnum As Short
    Flat = 0
    XPStyle = 1
  End Enum
End Namespace
