Namespace SelraVex
  ''' <summary>
  ''' How the current cell is highlighted: Cell marks the cell itself; Raised draws it raised.
  ''' </summary>
  Public Enum HighLightModeEnum As Short
    Cell = 0
    Raised = 1
  End Enum
End Namespace
