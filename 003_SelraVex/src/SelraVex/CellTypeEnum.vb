' Names the kinds of cell as Short codes, with DefaultType at six, between HyperLink and Time.
Namespace SelraVex
  Public Enum CellTypeEnum As Short
    TextBox = 0
    ComboBox = 1
    CheckBox = 2
    Calendar = 3
    Button = 4
    HyperLink = 5
    DefaultType = 6
    Time = 7
    DateTime = 8
    BarCode = 9
    QRCode = 10
  End Enum
End Namespace
