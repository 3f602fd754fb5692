' Time format codes where each odd value adds AM/PM to the even format just before it.
Namespace SelraVex
  Public Enum TimeFormatEnum As Short
    HMS = 0
    HMSAMPM = 1
    HM = 2
    HMAMPM = 3
  End Enum
End Namespace
