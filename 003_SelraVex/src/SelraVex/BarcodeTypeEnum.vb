' Lists barcode symbologies as Byte codes, with zero meaning the default type.
Namespace SelraVex
  Public Enum BarcodeTypeEnum As Byte
    DefaultType = 0
    CODE39 = 1
    CODE128A = 2
    CODE128B = 3
    CODE128C = 4
    EAN128 = 5
    EAN13 = 6
    Interleaved2of5 = 7
  End Enum
End Namespace
