' Packs horizontal and vertical alignment into one code: the horizontal index times four plus the
' vertical index, so RightCenter is 3*4+2=14.
Namespace SelraVex
  Public Enum AlignmentEnum As Short
    GeneralGeneral = 0
    GeneralTop = 1
    GeneralCenter = 2
    GeneralBottom = 3
    LeftGeneral = 4
    LeftTop = 5
    LeftCenter = 6
    LeftBottom = 7
    CenterGeneral = 8
    CenterTop = 9
    CenterCenter = 10
    CenterBottom = 11
    RightGeneral = 12
    RightTop = 13
    RightCenter = 14
    RightBottom = 15
  End Enum
End Namespace
