' Gives the orders of year, month and day as Short codes, plus System.
Namespace SelraVex
  Public Enum DateFormatEnum As Short
    YMD = 0
    MDY = 1
    DMY = 2
    System = 3
  End Enum
End Namespace
