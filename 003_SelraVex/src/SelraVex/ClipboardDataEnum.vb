' Codes what clipboard content to carry, from text with format down to None.
Namespace SelraVex
  Public Enum ClipboardDataEnum As Short
    TextAndFormat = 0
    TextAndSelraVexFormat = 1
    Text = 2
    None = 3
  End Enum
End Namespace
