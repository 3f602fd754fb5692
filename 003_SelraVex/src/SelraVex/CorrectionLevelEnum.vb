Namespace SelraVex
  ''' <summary>
  ''' QR code error correction level, in the QR order L (about 7% recoverable) then M (about 15%).
  ''' </summary>
  Public Enum CorrectionLevelEnum As Short
    L = 0
    M = 1
  End Enum
End Namespace
